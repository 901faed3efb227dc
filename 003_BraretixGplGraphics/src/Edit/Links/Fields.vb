' Keeps an occupancy grid that link routing consults: a working rectangle is cut into cells of a
' fixed step, each cell centre is a node, and two parallel integer matrices record, per node, what
' blocks a horizontal run and what blocks a vertical run. InitializeFields must run first to set
' the rectangle, step and index bounds. UpdateShapesOnFields then rebuilds both matrices from
' zero, ORing shape and contour codes in and writing port codes, and UpdateAvailability stamps a
' link's path with its output port's value. Queries convert pixels to node indices and scan a row
' or column against thresholds: a code of 8 or more blocks, a code of 4 or more rules out only the
' stricter Luxe checks, and an avoid value reports a crossing. Free, allocate, backup and restore
' helpers clear runs and put them back.
Imports System.Drawing
Imports Braretix.Gpl.Graphics.Edit.Links.Regions
Imports Braretix.Gpl.Graphics.Edit.Enums
Imports Braretix.Gpl.Graphics.Edit.Images
Imports Braretix.Gpl.Graphics.Shapes
Imports Braretix.Gpl.Graphics.Shapes.Ports
Imports Braretix.Gpl.Graphics.Edit.Links.Routers

Namespace Edit.Links
    ''' <summary>
    ''' Both matrices are indexed (column, row) in node units. A horizontal segment is tested
    ''' against m_HorizontalFields along its row, and a vertical segment against m_VerticalFields
    ''' along its column. The avoid-value overloads also read the other matrix at the same node.
    ''' </summary>
    Public Class Fields
        Implements IDisposable
        ''' <summary>
        ''' Shape interiors OR this bit into both matrices. The non-Luxe checks treat any code of 8
        ''' or more as blocked, so PortOccupied (16) and a node carrying both shape bits (12) block
        ''' as well.
        ''' </summary>
        Public Const ShapeOccupied As Integer = &H8
        ''' <summary>
        ''' ORed one node outside a shape's outline. Only the Luxe checks and the Availability
        ''' reports react to it; the ordinary checks let it through.
        ''' </summary>
        Public Const ShapeContourOccupied As Integer = &H4
        ''' <summary>
        ''' Values 1 and 2 lie below the contour threshold, so none of the checks in this class
        ''' treat them as blocking.
        ''' </summary>
        Public Const InputDirection As Integer = &H1
        Public Const OutputDirection As Integer = &H2
        ''' <summary>
        ''' Written over the horizontal cells beside a port and ORed into one vertical cell. At 16
        ''' it exceeds ShapeOccupied, so ports block the ordinary checks, but fifo reads treat it as
        ''' free unless 16 is listed in CheckedKey.
        ''' </summary>
        Public Const PortOccupied As Integer = &H10
        ''' <summary>
        ''' Equal to ShapeOccupied. Unoccupied (0) is the code the Free methods write back.
        ''' </summary>
        Public Const Occupied As Integer = &H8
        Public Const Unoccupied As Integer = &H0

        ''' <summary>
        ''' Flags returned by the Get...Availability and GetMaxIndex methods. These bit values
        ''' differ from the cell codes above (ContourOccupied is 1 here but 4 in a cell), so the two
        ''' are not interchangeable.
        ''' </summary>
        <Flags>
        Public Enum Availability As Integer
            Unoccupied = 0
            ContourOccupied = 1 << 0
            Occupied = 1 << 1
            ''' <summary>
            ''' Returned when the perpendicular matrix at a scanned node holds the avoid value.
            ''' </summary>
            SelfCroissing = 1 << 2
        End Enum

        Protected Property Logger As NLog.Logger = NLog.LogManager.GetLogger(Utils.LoggerNameProvider.Link)
#Region "Attributes"
        ''' <summary>
        ''' Codes consulted when a vertical run passes a node, indexed (column, row).
        ''' </summary>
        Private m_VerticalFields As Integer(,)
        ''' <summary>
        ''' Codes consulted when a horizontal run passes a node, indexed (column, row).
        ''' </summary>
        Private m_HorizontalFields As Integer(,)
        ''' <summary>
        ''' Lower bounds are set to 0 by InitializeFields. Upper bounds are the highest valid node
        ''' index on each axis.
        ''' </summary>
        Private m_HorizontalLowerBound As Integer
        Private m_HorizontalUpperBound As Integer
        Private m_VerticalUpperBound As Integer
        Private m_VerticalLowerBound As Integer
        ''' <summary>
        ''' Distance in pixels between neighbouring node centres; both parts must be positive before
        ''' any pixel-to-index conversion.
        ''' </summary>
        Private m_SizeStep As Size
        ''' <summary>
        ''' Working rectangle in pixels; node 0 on each axis sits half a step inside its location.
        ''' </summary>
        Private m_Rectangle As Rectangle
        ''' <summary>
        ''' Holds node indices when set through SetReferencePoint, but whatever is passed when set
        ''' through the property directly.
        ''' </summary>
        Private m_ReferencePoint As Point
        ''' <summary>
        ''' Codes that fifo reads report unchanged; any other code of PortOccupied or above reads as
        ''' Unoccupied.
        ''' </summary>
        Private m_CheckedKey As New List(Of Integer)
        ''' <summary>
        ''' Taken only by the rebuild in UpdateShapesOnFields; the other queries and updates do not
        ''' lock.
        ''' </summary>
        Private m_SyncLock As New Object
#End Region
#Region "Properties"
        ''' <summary>
        ''' Returns the live list, so keys a caller adds or removes take effect on the next fifo
        ''' read.
        ''' </summary>
        Public ReadOnly Property CheckedKey As List(Of Integer)
            Get
                Return m_CheckedKey
            End Get
        End Property
        Public ReadOnly Property Bounds As Rectangle
            Get
                Return m_Rectangle
            End Get
        End Property
        Public ReadOnly Property HorizontalUpperBound As Integer
            Get
                Return m_HorizontalUpperBound
            End Get
        End Property
        Public ReadOnly Property HorizontalLowerBound As Integer
            Get
                Return m_HorizontalLowerBound
            End Get
        End Property
        Public ReadOnly Property VerticalUpperBound As Integer
            Get
                Return m_VerticalUpperBound
            End Get
        End Property
        Public ReadOnly Property VerticalLowerBound As Integer
            Get
                Return m_VerticalLowerBound
            End Get
        End Property
        Public Property ReferencePoint() As Point
            Get
                Return m_ReferencePoint
            End Get
            Set(ByVal Value As Point)
                m_ReferencePoint = Value
            End Set
        End Property
        ''' <summary>
        ''' Converts pixels to node indices before storing: with location 0 and step 10, pixel (37,
        ''' 41) becomes (3, 4).
        ''' </summary>
        Public Sub SetReferencePoint(ByVal p As Point)
            Me.ReferencePoint = New Point(Me.GetIndexByValueWidth(p.X), Me.GetIndexByValueHeight(p.Y))
        End Sub

        ''' <summary>
        ''' Shrinks both matrices to one cell and zeroes the upper bounds instead of releasing
        ''' anything, so a later InitializeFields call makes the instance usable again.
        ''' </summary>
        Public Sub Dispose() Implements System.IDisposable.Dispose
            Me.m_HorizontalUpperBound = 0
            Me.m_VerticalUpperBound = 0
            Me.m_HorizontalFields = New Integer(0, 0) {}
            Me.m_VerticalFields = New Integer(0, 0) {}
            Me.m_CheckedKey.Clear()
        End Sub

#End Region
#Region "Protected methods"
        ''' <summary>
        ''' Rounds a half upward for positive input, so 3.5 gives 4 and 3.49 gives 3. For negative
        ''' input Fix truncates toward zero and the remainder is negative, so -2.7 gives -2.
        ''' </summary>
        Private Function GetNearestNumber(ByVal value As Single) As Integer
            Dim index As Integer
            Dim temp As Integer

            temp = CInt(Fix(value))
            If (value - temp) < 0.5 Then
                index = temp
            Else
                index = temp + 1
            End If
            Return index
        End Function
        ''' <summary>
        ''' Returns the largest index whose centre, index*bound + bound\2, does not pass value,
        ''' starting from a rounded guess. With bound 10, value 68 and guess 6, the centre 65 fits,
        ''' giving 6; value 63 with guess 6 falls back to 5. The result is floored at 0. The centre
        ''' here is measured from zero, not from the rectangle location.
        ''' </summary>
        Friend Function GetMaxInfIndex(ByVal value As Integer, ByVal index As Integer, ByVal bound As Integer) As Integer
            Dim position As Integer

            position = index * bound + bound \ 2
            If position > value Then
                position = index - 1
            Else
                position = index
            End If
            Return Me.ValidIndex(position)
        End Function
        ''' <summary>
        ''' Mirror of GetMaxInfIndex: returns the smallest index whose centre reaches value, with
        ''' the step up capped at maxIndex. With bound 10, value 32 and guess 3, the centre 35
        ''' suffices, giving 3; value 36 with guess 3 gives 4.
        ''' </summary>
        Friend Function GetMinSupIndex(ByVal value As Integer, ByVal index As Integer, ByVal bound As Integer, ByVal maxIndex As Integer) As Integer
            Dim position As Integer

            position = index * bound + bound \ 2
            If position < value Then
                position = IIf(index >= maxIndex, index, index + 1)
            Else
                position = index
            End If
            Return Me.ValidIndex(position)
        End Function
        ''' <summary>
        ''' Floors at zero only; there is no upper clamp.
        ''' </summary>
        Private Function ValidIndex(ByVal index As Integer) As Integer
            Return IIf(index < 0, 0, index)
        End Function
        ''' <summary>
        ''' Subtracts the rectangle's X and half a step, divides by the step and rounds. Each node
        ''' therefore owns the pixels of its own cell: with X 0 and step 10, pixels 30 to 39 map to
        ''' node 3, whose centre is 35.
        ''' </summary>
        Friend Function GetIndexByValueWidth(ByVal value As Integer) As Integer
            Dim position As Single

            position = value - Me.m_Rectangle.Location.X - (Me.m_SizeStep.Width \ 2)
            Return GetNearestNumber(position / Me.m_SizeStep.Width)
        End Function
        ''' <summary>
        ''' Inverse of GetIndexByValueWidth, giving the centre pixel: index 3, step 10, X 0 gives
        ''' 35. With an odd step such as 7, the half step is 3 through integer division.
        ''' </summary>
        Friend Function GetValueByIndexWidth(ByVal index As Integer) As Integer
            Return ((index * Me.m_SizeStep.Width) + (Me.m_SizeStep.Width \ 2)) + Me.m_Rectangle.Location.X
        End Function
        ''' <summary>
        ''' Truncates toward zero to a multiple of the step counted from pixel 0, ignoring the
        ''' rectangle location and node centres. With step 10, 37 maps to 30 and -7 to 0. A zero
        ''' step leaves that axis unchanged.
        ''' </summary>
        Public Function GetLocationOnGrid(ByVal p As Point) As Point
            If Me.m_SizeStep.Width > 0 Then
                p.X = CInt(Math.Truncate(p.X / Me.m_SizeStep.Width) * Me.m_SizeStep.Width)
            End If
            If Me.m_SizeStep.Height > 0 Then
                p.Y = CInt(Math.Truncate(p.Y / Me.m_SizeStep.Height) * Me.m_SizeStep.Height)
            End If

            Return p
        End Function

        ''' <summary>
        ''' Same conversion as GetIndexByValueWidth, applied to the Y axis.
        ''' </summary>
        Friend Function GetIndexByValueHeight(ByVal value As Integer) As Integer
            Dim position As Single

            position = value - Me.m_Rectangle.Location.Y - (Me.m_SizeStep.Height \ 2)
            Return GetNearestNumber(position / Me.m_SizeStep.Height)
        End Function
        Friend Function GetValueByIndexHeight(ByVal index As Integer) As Integer
            Return ((index * Me.m_SizeStep.Height) + (Me.m_SizeStep.Height \ 2)) + Me.m_Rectangle.Location.Y
        End Function
        ''' <summary>
        ''' A pixel point is valid when both converted indices fall within bounds. Because indexing
        ''' rounds, with X 0, width 100 and step 10 (upper bound 10), pixel -4 maps to 0 and is
        ''' valid, pixel 109 maps to 10 and is valid, while -20 and 110 are rejected.
        ''' </summary>
        Public Function IsValidLocation(ByVal x As Integer, ByVal y As Integer) As Boolean
            Return IsValidHorizontalValue(x) AndAlso IsValidVerticalValue(y)
        End Function
        Private Function IsValidVerticalValue(ByVal value As Integer) As Boolean
            Dim position As Integer

            position = Me.GetIndexByValueHeight(value)
            If (position >= Me.m_VerticalLowerBound) AndAlso (position <= Me.m_VerticalUpperBound) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Works directly on node indices, with no pixel conversion.
        ''' </summary>
        Private Function IsValidIndexLocation(ByVal x As Integer, ByVal y As Integer) As Boolean
            Return IsValidHorizontalIndex(x) AndAlso IsValidVerticalIndex(y)
        End Function

        Private Function IsValidHorizontalIndex(ByVal value As Integer) As Boolean
            Dim position As Integer

            position = value
            If (position >= Me.m_HorizontalLowerBound) AndAlso (position <= Me.m_HorizontalUpperBound) Then
                Return True
            Else
                Return False
            End If
        End Function
        Private Function IsValidVerticalIndex(ByVal value As Integer) As Boolean
            Dim position As Integer

            position = value
            If (position >= Me.m_VerticalLowerBound) AndAlso (position <= Me.m_VerticalUpperBound) Then
                Return True
            Else
                Return False
            End If
        End Function
        Private Function IsValidHorizontalValue(ByVal value As Integer) As Boolean
            Dim position As Integer

            position = Me.GetIndexByValueWidth(value)
            If (position >= Me.m_HorizontalLowerBound) AndAlso (position <= Me.m_HorizontalUpperBound) Then
                Return True
            Else
                Return False
            End If
        End Function
#End Region
#Region "Public methods"
        Public Function IsValidLocation(ByVal value As Point) As Boolean
            Return IsValidLocation(value.X, value.Y)
        End Function
        ''' <summary>
        ''' CInt rounds each coordinate to the nearest integer (halves to even) before the
        ''' pixel-to-index conversion.
        ''' </summary>
        Public Function IsValidLocation(ByVal value As PointF) As Boolean
            Return Me.IsValidLocation(CInt(value.X), CInt(value.Y))
        End Function

        ''' <summary>
        ''' Endpoints may come in either order and both are inclusive. A node blocks when its
        ''' fifo-filtered horizontal code is 8 or more, so with fifo True, codes of PortOccupied or
        ''' above that are not in CheckedKey pass, while shape interiors still block.
        ''' </summary>
        Public Function IsHorizontalAvailable(ByVal verticalIndex As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal fifo As Boolean) As Boolean
            Dim s As Integer
            Dim e As Integer
            Dim j As Integer

            s = Math.Min(startIndex, endIndex)
            e = Math.Max(startIndex, endIndex)
            For j = s To e
                If GetFirstInFirstOutFieldValue(j, verticalIndex, fifo) >= &H8 Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' Reads raw horizontal codes with threshold 8, so contour nodes pass.
        ''' </summary>
        Public Function IsHorizontalAvailable(ByVal verticalIndex As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer) As Boolean
            Dim s As Integer
            Dim e As Integer
            Dim j As Integer

            s = Math.Min(startIndex, endIndex)
            e = Math.Max(startIndex, endIndex)
            For j = s To e
                If Me.m_HorizontalFields(j, verticalIndex) >= &H8 Then Return False

            Next
            Return True
        End Function

        ''' <summary>
        ''' Also fails where the vertical matrix at the same node equals avoidValue, meaning the run
        ''' would meet a vertical run stamped with that value. An avoidValue of 0 matches every
        ''' empty vertical cell.
        ''' </summary>
        Public Function IsHorizontalAvailable(ByVal verticalIndex As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal avoidValue As Integer) As Boolean
            Dim s As Integer
            Dim e As Integer
            Dim j As Integer

            s = Math.Min(startIndex, endIndex)
            e = Math.Max(startIndex, endIndex)
            For j = s To e
                If Me.m_HorizontalFields(j, verticalIndex) >= &H8 OrElse Me.m_VerticalFields(j, verticalIndex) = avoidValue Then Return False
            Next
            Return True
        End Function
        ''' <summary>
        ''' Threshold 4, so shape contours block as well as interiors.
        ''' </summary>
        Public Function IsHorizontalAvailableLuxe(ByVal verticalIndex As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal avoidValue As Integer) As Boolean
            Dim s As Integer
            Dim e As Integer
            Dim j As Integer

            s = Math.Min(startIndex, endIndex)
            e = Math.Max(startIndex, endIndex)
            For j = s To e
                If Me.m_HorizontalFields(j, verticalIndex) >= &H4 OrElse Me.m_VerticalFields(j, verticalIndex) = avoidValue Then Return False
            Next
            Return True
        End Function

        Public Function IsHorizontalAvailableLuxe(ByVal verticalIndex As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer) As Boolean
            Dim s As Integer
            Dim e As Integer
            Dim j As Integer

            s = Math.Min(startIndex, endIndex)
            e = Math.Max(startIndex, endIndex)
            For j = s To e
                If (Me.m_HorizontalFields(j, verticalIndex) >= &H4) Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' Returns Occupied at the first code of 8 or more without scanning further; otherwise the
        ''' result is Unoccupied or ContourOccupied. Codes 0,4,0 give ContourOccupied and 0,4,8 give
        ''' Occupied. Case order matters because a code of 12 would also satisfy the second case.
        ''' </summary>
        Public Function GetHorizontalAvailability(ByVal verticalIndex As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer) As Availability
            Dim state As Availability = Availability.Unoccupied
            Dim s As Integer
            Dim e As Integer
            Dim j As Integer

            s = Math.Min(startIndex, endIndex)
            e = Math.Max(startIndex, endIndex)
            For j = s To e
                Select Case Me.m_HorizontalFields(j, verticalIndex)
                    Case Is >= ShapeOccupied
                        Return Availability.Occupied
                    Case Is >= ShapeContourOccupied
                        state = state Or Availability.ContourOccupied
                End Select
            Next
            Return state

        End Function
        ''' <summary>
        ''' The avoid test runs before the occupancy test at each node, so the earliest hit in scan
        ''' order decides, and at a single node SelfCroissing outranks Occupied.
        ''' </summary>
        Public Function GetHorizontalAvailability(ByVal verticalIndex As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal avoidValue As Integer) As Availability
            Dim state As Availability = Availability.Unoccupied
            Dim s As Integer
            Dim e As Integer
            Dim j As Integer

            s = Math.Min(startIndex, endIndex)
            e = Math.Max(startIndex, endIndex)
            For j = s To e
                If avoidValue = Me.m_VerticalFields(j, verticalIndex) Then
                    Return Availability.SelfCroissing
                End If

                Select Case Me.m_HorizontalFields(j, verticalIndex)
                    Case Is >= ShapeOccupied
                        Return Availability.Occupied
                    Case Is >= ShapeContourOccupied
                        state = state Or Availability.ContourOccupied
                End Select
            Next

            Return state

        End Function


        ''' <summary>
        ''' Column fixed, rows scanned inclusively in either order; codes of 8 or more block.
        ''' </summary>
        Public Function IsVerticalAvailable(ByVal horizontalIndex As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer) As Boolean
            Dim s As Integer
            Dim e As Integer
            Dim j As Integer

            s = Math.Min(startIndex, endIndex)
            e = Math.Max(startIndex, endIndex)
            For j = s To e
                If Me.m_VerticalFields(horizontalIndex, j) >= &H8 Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' The avoid check reads the horizontal matrix, the perpendicular one for a vertical run.
        ''' </summary>
        Public Function IsVerticalAvailable(ByVal horizontalIndex As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal avoidvalue As Integer) As Boolean
            Dim s As Integer
            Dim e As Integer
            Dim j As Integer

            s = Math.Min(startIndex, endIndex)
            e = Math.Max(startIndex, endIndex)
            For j = s To e
                If Me.m_VerticalFields(horizontalIndex, j) >= &H8 OrElse Me.m_HorizontalFields(horizontalIndex, j) = avoidvalue Then Return False
            Next
            Return True
        End Function
        ''' <summary>
        ''' isLux is reset to True on entry and cleared at any contour node. At each node the order
        ''' is occupancy, then contour, then avoid, so a False return can follow an isLux already
        ''' cleared at that node.
        ''' </summary>
        Public Function IsVerticalAvailable(ByVal horizontalIndex As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal avoidvalue As Integer, ByRef isLux As Boolean) As Boolean
            Dim s As Integer
            Dim e As Integer
            Dim j As Integer
            isLux = True
            s = Math.Min(startIndex, endIndex)
            e = Math.Max(startIndex, endIndex)
            For j = s To e
                Dim tempValue = Me.m_VerticalFields(horizontalIndex, j)
                If tempValue >= ShapeOccupied Then Return False
                If tempValue >= ShapeContourOccupied Then isLux = False
                If Me.m_HorizontalFields(horizontalIndex, j) = avoidvalue Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' Same as the overload above but without an avoid value; isLux is True only if no scanned
        ''' node reached 4.
        ''' </summary>
        Public Function IsVerticalAvailable(ByVal horizontalIndex As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer, ByRef isLux As Boolean) As Boolean
            Dim s As Integer
            Dim e As Integer
            Dim j As Integer
            isLux = True
            s = Math.Min(startIndex, endIndex)
            e = Math.Max(startIndex, endIndex)
            For j = s To e
                Dim tempValue = Me.m_VerticalFields(horizontalIndex, j)
                If tempValue >= ShapeOccupied Then Return False
                If tempValue >= ShapeContourOccupied Then isLux = False
            Next
            Return True
        End Function

        ''' <summary>
        ''' Luxe vertical check: threshold 4, plus the avoid value tested in the horizontal matrix.
        ''' </summary>
        Public Function IsVerticalAvailableLuxe(ByVal horizontalIndex As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal avoidvalue As Integer) As Boolean
            Dim s As Integer
            Dim e As Integer
            Dim j As Integer

            s = Math.Min(startIndex, endIndex)
            e = Math.Max(startIndex, endIndex)
            For j = s To e
                If Me.m_VerticalFields(horizontalIndex, j) >= ShapeContourOccupied OrElse Me.m_HorizontalFields(horizontalIndex, j) = avoidvalue Then Return False
            Next
            Return True
        End Function

        Public Function IsVerticalAvailableLuxe(ByVal horizontalIndex As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer) As Boolean
            Dim s As Integer
            Dim e As Integer
            Dim j As Integer

            s = Math.Min(startIndex, endIndex)
            e = Math.Max(startIndex, endIndex)
            For j = s To e
                If Me.m_VerticalFields(horizontalIndex, j) >= ShapeContourOccupied Then Return False
            Next
            Return True
        End Function
        ''' <summary>
        ''' Vertical counterpart of GetHorizontalAvailability, with the same early Occupied return
        ''' and the same case order.
        ''' </summary>
        Public Function GetVerticalAvailability(ByVal horizontalIndex As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer) As Availability
            Dim state As Availability = Availability.Unoccupied
            Dim s As Integer
            Dim e As Integer
            Dim j As Integer

            s = Math.Min(startIndex, endIndex)
            e = Math.Max(startIndex, endIndex)
            For j = s To e
                Select Case Me.m_VerticalFields(horizontalIndex, j)
                    Case Is >= ShapeOccupied
                        Return Availability.Occupied
                    Case Is >= ShapeContourOccupied
                        state = state Or Availability.ContourOccupied
                End Select
            Next

            Return state
        End Function
        ''' <summary>
        ''' The avoid test reads the horizontal matrix and is applied before the occupancy test at
        ''' each node.
        ''' </summary>
        Public Function GetVerticalAvailability(ByVal horizontalIndex As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal avoidValue As Integer) As Availability
            Dim state As Availability = Availability.Unoccupied
            Dim s As Integer
            Dim e As Integer
            Dim j As Integer

            s = Math.Min(startIndex, endIndex)
            e = Math.Max(startIndex, endIndex)
            For j = s To e
                If avoidValue = Me.m_HorizontalFields(horizontalIndex, j) Then
                    Return Availability.SelfCroissing
                End If

                Select Case Me.m_VerticalFields(horizontalIndex, j)
                    Case Is >= ShapeOccupied
                        Return Availability.Occupied
                    Case Is >= ShapeContourOccupied
                        state = state Or Availability.ContourOccupied
                End Select
            Next

            Return state
        End Function

        ''' <summary>
        ''' Tries candidate columns in array order and returns the first whose rows
        ''' topValue..bottomValue contain no code of 8 or more. solution is left untouched when no
        ''' candidate qualifies; the other ByRef arguments are only read.
        ''' </summary>
        Public Function GetFirstAvailableVertical(ByRef index As Integer(), ByRef topValue As Integer, ByRef bottomValue As Integer, ByRef solution As Integer) As Boolean

            For Each i As Integer In index
                If IsVerticalAvailable(i, topValue, bottomValue) Then
                    solution = i
                    Return True
                End If
            Next

            Return False
        End Function
        ''' <summary>
        ''' Prefers a fully clear candidate but remembers the first passable one that crosses a
        ''' contour as a fallback. For candidates {5,6,7} where 5 blocks, 6 touches a contour and 7
        ''' is clear, solution is 7; if 7 also blocked, solution is 6 and isLux is False. On a clear
        ''' hit isLux keeps whatever the caller passed in.
        ''' </summary>
        Public Function GetFirstAvailableVertical(ByRef index As Integer(), ByRef topValue As Integer, ByRef bottomValue As Integer, ByRef solution As Integer, ByRef isLux As Boolean) As Boolean
            Dim state As Boolean = False
            Dim hasLUX As Boolean = False
            Dim firstEncountered As Integer
            For Each i As Integer In index
                ' state receives IsVerticalAvailable's isLux output: True means the column crossed
                ' no contour.
                If IsVerticalAvailable(i, topValue, bottomValue, state) Then
                    If Not state Then
                        If Not hasLUX Then
                            hasLUX = True
                            firstEncountered = i
                        End If
                    Else
                        solution = i
                        Return True

                    End If

                End If
            Next
            If hasLUX Then
                isLux = False
                solution = firstEncountered
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Luxe variant: a candidate row must be free of any code of 4 or more, and there is no
        ''' fallback.
        ''' </summary>
        Public Function GetFirstAvailableHorizontalLuxe(ByRef index As Integer(), ByRef leftValue As Integer, ByRef rightValue As Integer, ByRef solution As Integer) As Boolean

            For Each i As Integer In index
                If IsHorizontalAvailableLuxe(i, leftValue, rightValue) Then
                    solution = i
                    Return True
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' Luxe variant for columns, with the same first-match rule and no fallback.
        ''' </summary>
        Public Function GetFirstAvailableVerticalLuxe(ByRef index As Integer(), ByRef topValue As Integer, ByRef bottomValue As Integer, ByRef solution As Integer) As Boolean

            For Each i As Integer In index
                If IsVerticalAvailableLuxe(i, topValue, bottomValue) Then
                    solution = i
                    Return True
                End If
            Next

            Return False
        End Function
        ''' <summary>
        ''' These four clamp an index on one side only; GetHValidIndex and GetVValidIndex clamp both
        ''' sides.
        ''' </summary>
        Public Function GetVMaxValue(ByVal value As Integer) As Integer
            Return Math.Min(value, Me.VerticalUpperBound)
        End Function

        Public Function GetVMinValue(ByVal value As Integer) As Integer
            Return Math.Max(value, Me.VerticalLowerBound)
        End Function

        Public Function GetHMaxValue(ByVal value As Integer) As Integer
            Return Math.Min(value, Me.HorizontalUpperBound)
        End Function

        Public Function GetHMinValue(ByVal value As Integer) As Integer
            Return Math.Max(value, Me.HorizontalLowerBound)
        End Function

        Public Function GetHValidIndex(ByVal index As Integer) As Integer
            Select Case index
                Case Is < Me.m_HorizontalLowerBound
                    Return Me.m_HorizontalLowerBound
                Case Is > Me.m_HorizontalUpperBound
                    Return Me.m_HorizontalUpperBound
                Case Else
                    Return index
            End Select
        End Function
        Public Function GetVValidIndex(ByVal index As Integer) As Integer
            Select Case index
                Case Is < Me.m_VerticalLowerBound
                    Return Me.m_VerticalLowerBound
                Case Is > Me.m_VerticalUpperBound
                    Return Me.m_VerticalUpperBound
                Case Else
                    Return index
            End Select
        End Function
        ''' <summary>
        ''' Walks from startIndex toward endIndex in either direction and returns the last index
        ''' before the first code of 8 or more; startIndex itself is not tested. With start 2 and
        ''' end 7, a blocking code at 5 returns 4, one at 3 returns 2, and none returns 7.
        ''' </summary>
        Public Function GetMaxIndexHorizontal(ByVal verticalIndex As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer) As Integer
            Dim localIndex As Integer
            Dim shift As Integer
            Dim result As Integer


            shift = IIf(startIndex <= endIndex, 1, -1)
            localIndex = startIndex
            For result = startIndex + shift To endIndex Step shift
                If Me.m_HorizontalFields(result, verticalIndex) >= &H8 Then Return localIndex
                localIndex = result
            Next

            Return localIndex
        End Function

        ''' <summary>
        ''' Unlike the simple overload, this tests startIndex too and returns False with occupiedkey
        ''' set if that node blocks. On True, result is the farthest reachable index and occupiedkey
        ''' holds the code of the blocking node, if one was met. availability is only ORed into, so
        ''' the caller initialises it.
        ''' </summary>
        Public Function GetMaxIndexHorizontal(ByVal verticalIndex As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer, ByRef result As Integer, ByRef availability As Availability, ByRef occupiedkey As Integer, ByVal fifo As Boolean) As Boolean
            Dim shift As Integer
            Dim resultElement As Integer

            resultElement = Me.GetFirstInFirstOutFieldValue(startIndex, verticalIndex, fifo)
            If resultElement >= ShapeOccupied Then occupiedkey = Me.m_HorizontalFields(startIndex, verticalIndex) : Return False

            ' Only a code of exactly 4 sets ContourOccupied; other codes below 8 pass without a
            ' flag.
            If resultElement = ShapeContourOccupied Then
                availability = availability Or Fields.Availability.ContourOccupied
            End If

            shift = IIf(startIndex <= endIndex, 1, -1)
            result = startIndex
            For j = startIndex + shift To endIndex Step shift
                resultElement = Me.GetFirstInFirstOutFieldValue(j, verticalIndex, fifo)
                If resultElement >= ShapeOccupied Then occupiedkey = Me.m_HorizontalFields(j, verticalIndex) : Exit For
                If resultElement = ShapeContourOccupied Then availability = availability Or Fields.Availability.ContourOccupied
                result = j
            Next

            Return True
        End Function

        ''' <summary>
        ''' With fifo False this returns the raw horizontal code. With fifo True, codes listed in
        ''' CheckedKey and codes below PortOccupied come through unchanged, and any other code reads
        ''' as Unoccupied. With CheckedKey {20}, a cell holding 20 still blocks, while cells holding
        ''' 16 or 32 read as free.
        ''' </summary>
        Private Function GetFirstInFirstOutFieldValue(ByVal horizontalIndex As Integer, ByVal verticalIndex As Integer, ByVal fifo As Boolean) As Integer
            If (fifo) Then
                If Me.CheckedKey.Contains(Me.m_HorizontalFields(horizontalIndex, verticalIndex)) Then
                    Return Me.m_HorizontalFields(horizontalIndex, verticalIndex)
                ElseIf (Me.m_HorizontalFields(horizontalIndex, verticalIndex) < PortOccupied) Then
                    Return Me.m_HorizontalFields(horizontalIndex, verticalIndex)
                Else
                    Return Fields.Unoccupied
                End If
            Else
                Return Me.m_HorizontalFields(horizontalIndex, verticalIndex)
            End If
        End Function
        ''' <summary>
        ''' Same walk and result contract as the fifo overload, but on raw codes with no CheckedKey
        ''' filtering.
        ''' </summary>
        Public Function GetMaxIndexHorizontal(ByVal verticalIndex As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer, ByRef result As Integer, ByRef availability As Availability, ByRef occupiedkey As Integer) As Boolean
            Dim shift As Integer
            Dim resultElement As Integer

            resultElement = Me.m_HorizontalFields(startIndex, verticalIndex)
            If resultElement >= ShapeOccupied Then occupiedkey = Me.m_HorizontalFields(startIndex, verticalIndex) : Return False

            If resultElement = ShapeContourOccupied Then
                availability = availability Or Fields.Availability.ContourOccupied
            End If

            shift = IIf(startIndex <= endIndex, 1, -1)
            result = startIndex
            For j = startIndex + shift To endIndex Step shift
                resultElement = Me.m_HorizontalFields(j, verticalIndex)
                If resultElement >= ShapeOccupied Then occupiedkey = Me.m_HorizontalFields(j, verticalIndex) : Exit For
                If resultElement = ShapeContourOccupied Then availability = availability Or Fields.Availability.ContourOccupied
                result = j
            Next

            Return True
        End Function
        Public ReadOnly Property Location As Point
            Get
                Return Me.m_Rectangle.Location
            End Get
        End Property
#End Region

        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Vertical mirror of the simple GetMaxIndexHorizontal: startIndex is untested and the walk
        ''' stops before the first code of 8 or more.
        ''' </summary>
        Public Function GetMaxIndexVertical(ByVal horizontalIndex As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer) As Integer
            Dim localIndex As Integer
            Dim shift As Integer
            Dim result As Integer


            shift = IIf(startIndex <= endIndex, 1, -1)
            localIndex = startIndex
            For result = startIndex + shift To endIndex Step shift
                If Me.m_VerticalFields(horizontalIndex, result) >= &H8 Then Return localIndex
                localIndex = result
            Next

            Return localIndex
        End Function
        ''' <summary>
        ''' Returns False only when the start node blocks. There is no occupied key, and
        ''' availability is ORed, never reset.
        ''' </summary>
        Public Function GetMaxIndexVertical(ByVal horizontalIndex As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer, ByRef result As Integer, ByRef availability As Availability) As Boolean
            Dim shift As Integer
            Dim resultElement As Integer

            resultElement = Me.m_VerticalFields(horizontalIndex, startIndex)
            If resultElement >= &H8 Then Return False

            If resultElement = &H4 Then
                availability = availability Or Fields.Availability.ContourOccupied
            End If

            shift = IIf(startIndex <= endIndex, 1, -1)
            result = startIndex
            For j = startIndex + shift To endIndex Step shift
                resultElement = Me.m_VerticalFields(horizontalIndex, j)
                If resultElement >= &H8 Then Exit For
                If resultElement = &H4 Then availability = availability Or Fields.Availability.ContourOccupied
                result = j
            Next

            Return True
        End Function
        ''' <summary>
        ''' At the start node, availability is ORed before the avoid test, so a False return can
        ''' still leave ContourOccupied set. In the loop, an avoid hit stops the walk before that
        ''' node, leaving result at the previous index.
        ''' </summary>
        Public Function GetMaxIndexVertical(ByVal horizontalIndex As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer, ByRef result As Integer, ByVal avoidValue As Integer, ByRef availability As Availability) As Boolean
            Dim shift As Integer
            Dim resultElement As Integer

            resultElement = Me.m_VerticalFields(horizontalIndex, startIndex)
            If resultElement >= &H8 Then Return False

            If resultElement = &H4 Then
                availability = availability Or Fields.Availability.ContourOccupied
            End If
            If Me.m_HorizontalFields(horizontalIndex, startIndex) = avoidValue Then Return False
            shift = IIf(startIndex <= endIndex, 1, -1)
            result = startIndex
            For j = startIndex + shift To endIndex Step shift
                resultElement = Me.m_VerticalFields(horizontalIndex, j)
                If resultElement >= &H8 Then Exit For
                If resultElement = &H4 Then availability = availability Or Fields.Availability.ContourOccupied
                If Me.m_HorizontalFields(horizontalIndex, j) = avoidValue Then Exit For
                result = j
            Next

            Return True
        End Function

        ''' <summary>
        ''' Upper bounds are the ceiling of size over step: width 95 with step 10 gives 10, so nodes
        ''' 0 to 10 are addressable. Both steps must be positive. Reallocating the matrices discards
        ''' every stored code.
        ''' </summary>
        Friend Sub InitializeFields(ByVal workingRectangle As Rectangle, ByVal sizeStep As Size)
            Me.m_Rectangle = workingRectangle
            Me.m_SizeStep = sizeStep
            Me.m_HorizontalUpperBound = CInt(Math.Ceiling(Me.m_Rectangle.Width / CType(Me.m_SizeStep.Width, Double)))
            Me.m_VerticalUpperBound = CInt(Math.Ceiling(Me.m_Rectangle.Height / CType(Me.m_SizeStep.Height, Double)))
            Me.m_HorizontalLowerBound = 0
            Me.m_VerticalLowerBound = 0
            InitializeMatrix()
        End Sub

        Friend Sub InitializeMatrix()
            ' VB array bounds are upper indices, so each matrix accepts indices up to upper bound
            ' + 1, one past the last valid node. This leaves room for the contour that
            ' SetShapeOnFields writes at endIndex + 1.
            Me.m_VerticalFields = New Integer(Me.m_HorizontalUpperBound + 1, Me.m_VerticalUpperBound + 1) {}
            Me.m_HorizontalFields = New Integer(Me.m_HorizontalUpperBound + 1, Me.m_VerticalUpperBound + 1) {}
        End Sub

        ''' <summary>
        ''' Order matters: the matrices are recreated empty, shapes OR their bits in, and ports run
        ''' last because the port allocators overwrite horizontal cells with PortOccupied. Link
        ''' paths stamped earlier by UpdateAvailability are lost and are not restamped here.
        ''' </summary>
        Public Sub UpdateShapesOnFields(manager As GlobalManager, ByVal shapes As ShapeCollection)
            SyncLock m_SyncLock
                Me.InitializeMatrix()

                For Each currentShape In shapes
                    SetShapeOnFields(currentShape, True)
                Next
                For Each currentInputPort In manager.InputPorts.Values
                    AllocateInputPort(currentInputPort)
                Next
                For Each currentOutputPort In manager.OutputPorts.Values
                    AllocateOutputPort(currentOutputPort)
                Next
            End SyncLock

        End Sub


        ''' <summary>
        ''' Clips the shape's link bounds to the working rectangle, converts the pixel extent to the
        ''' inclusive node range inside it, rings that range with contour bits one node outside,
        ''' then sets ShapeOccupied inside. With step 10 and location 0, extent x 32..68 occupies
        ''' columns 3 to 6 (centres 35 to 65), with the contour on columns 2 and 7. Bits are ORed,
        ''' so overlapping shapes accumulate.
        ''' </summary>
        Public Sub SetShapeOnFields(ByVal shape As Shape, ByVal refresh As Boolean)
            If (refresh) Then shape.Refresh()
            Dim rect As Rectangle

            rect = Me.GetValidFieldBounds(shape.GetBoundsForLink)
            Dim startIndexH As Integer = GetMinSupIndex(rect.X, GetIndexByValueWidth(rect.X), m_SizeStep.Width, m_HorizontalUpperBound)
            Dim startIndexV As Integer = GetMinSupIndex(rect.Y, GetIndexByValueHeight(rect.Y), m_SizeStep.Height, m_VerticalUpperBound)
            Dim endIndexH As Integer = GetMaxInfIndex(rect.X + rect.Width, GetIndexByValueWidth(rect.X + rect.Width), m_SizeStep.Width)
            Dim endIndexV As Integer = GetMaxInfIndex(rect.Y + rect.Height, GetIndexByValueHeight(rect.Y + rect.Height), m_SizeStep.Height)
            ' The side columns also cover the corner rows startV-1..endV+1. A negative side
            ' column, for a shape at the left edge, is skipped, and the first row is clamped at 0.
            For Each bound As Integer In {startIndexH - 1, endIndexH + 1}
                If bound < 0 Then Continue For
                For k = Math.Max(startIndexV - 1, 0) To endIndexV + 1
                    Me.m_VerticalFields(bound, k) = m_VerticalFields(bound, k) Or Me.ShapeContourOccupied
                    Me.m_HorizontalFields(bound, k) = m_HorizontalFields(bound, k) Or Me.ShapeContourOccupied
                Next

            Next
            ' Top and bottom rows cover only startH..endH because the corners were written above;
            ' a negative row is skipped.
            For Each bound As Integer In {startIndexV - 1, endIndexV + 1}
                If bound < 0 Then Continue For
                For k = startIndexH To endIndexH
                    Me.m_VerticalFields(k, bound) = m_VerticalFields(k, bound) Or Me.ShapeContourOccupied
                    Me.m_HorizontalFields(k, bound) = m_HorizontalFields(k, bound) Or Me.ShapeContourOccupied
                Next
            Next

            ' The interior is marked after the ring, and because both use OR, a node that is
            ' contour for one shape and interior for another ends up as 12.
            For i As Integer = startIndexH To endIndexH
                For j As Integer = startIndexV To endIndexV
                    Me.m_VerticalFields(i, j) = m_VerticalFields(i, j) Or Me.ShapeOccupied
                    Me.m_HorizontalFields(i, j) = m_HorizontalFields(i, j) Or Me.ShapeOccupied
                Next
            Next

        End Sub

        ''' <summary>
        ''' Takes pixel coordinates and converts them, the same as IsValidLocation.
        ''' </summary>
        Private Function IsValidPointIndex(ByVal p As Point) As Boolean
            Return IsValidLocation(p.X, p.Y)
        End Function

        ''' <summary>
        ''' Returns an empty rectangle when the shape lies wholly outside the working area.
        ''' </summary>
        Friend Function GetValidFieldBounds(ByVal rect As Rectangle) As Rectangle
            Return Rectangle.Intersect(rect, Me.m_Rectangle)
        End Function

        ''' <summary>
        ''' Before stamping the path, counts how many columns the path's first and last horizontal
        ''' runs span and raises the output and input ports' MaxUsedIndex when the count is larger.
        ''' Paths with fewer than two points are ignored.
        ''' </summary>
        Public Sub UpdateAvailability(ByVal link As Link)
            Dim p As PointF()
            Dim chEnd As Integer
            Dim k As Integer
            Dim usedIndex As Integer

            p = link.Path
            chEnd = p.GetUpperBound(0)
            If chEnd <= 0 Then Exit Sub

            ' Advances k while the next point stays on the start row within one pixel, so p(k)
            ' ends the first horizontal run. For (0,50),(40,50),(40,90),(80,90), k stops at 1.
            k = 1
            While k < chEnd AndAlso Math.Abs(p(k + 1).Y - p(0).Y) < 1F

                k += 1
            End While

            ' k is at least 1 here. The count runs inclusively from the first node at or after
            ' p(0).X to the last node not past p(k).X: with step 10, 35 to 75 covers nodes 3 to 7,
            ' giving 5.
            If k > 0 Then
                usedIndex = GetMinSupIndex(p(0).X, GetIndexByValueWidth(CInt(p(0).X)), Me.m_SizeStep.Width, Me.m_HorizontalUpperBound)
                usedIndex = GetMaxInfIndex(p(k).X, GetIndexByValueWidth(CInt(p(k).X)), Me.m_SizeStep.Width) - usedIndex + 1
                link.OutputPort.MaxUsedIndex = IIf(usedIndex > link.OutputPort.MaxUsedIndex, usedIndex, link.OutputPort.MaxUsedIndex)

            End If
            ' Skipped when the whole path lies on one row, because k has then reached chEnd.
            ' Otherwise it walks back from chEnd-1 to where the last row starts; in the example k
            ' becomes 2, and 40 to 80 covers nodes 4 to 7, giving 4.
            If k < chEnd Then
                k = chEnd - 1
                While k > 0 AndAlso (Math.Abs(p(k - 1).Y - p(chEnd).Y) < 1F)
                    k -= 1
                End While
                usedIndex = GetMinSupIndex(p(k).X, GetIndexByValueWidth(CInt(p(k).X)), Me.m_SizeStep.Width, Me.m_HorizontalUpperBound)
                usedIndex = GetMaxInfIndex(p(chEnd).X, GetIndexByValueWidth(CInt(p(chEnd).X)), Me.m_SizeStep.Width) - usedIndex + 1
                link.InputPort.MaxUsedIndex = IIf(usedIndex > link.InputPort.MaxUsedIndex, usedIndex, link.InputPort.MaxUsedIndex)

            End If
            ' Uses the output port's OccupiedValue, so links sharing an output port are stamped
            ' with the same code.
            Me.UpdateAvailability(p, CType(link.OutputPort, OutputPort).OccupiedValue)
        End Sub

        ''' <summary>
        ''' Does not touch the matrices; it forwards the value to the port manager's root when the
        ''' port has a manager and does nothing otherwise.
        ''' </summary>
        Public Sub SetAvailability(outputPort As OutputPort, value As Integer)
            If outputPort.Manager IsNot Nothing Then
                outputPort.Manager.Root.SetAvailability(value)
            End If
        End Sub

        ''' <summary>
        ''' Frees the input port of each link on this output port, then the output port itself.
        ''' Because freeing overwrites, any other code stored in those cells is wiped too.
        ''' </summary>
        Public Sub FreePortAvailability(ByRef outputPort As OutputPort)
            Dim portLink As Link

            For Each portLink In outputPort.Links
                Me.FreeInputPort(portLink.InputPort)
            Next
            Me.FreeOutputPort(outputPort)
        End Sub

        ''' <summary>
        ''' Reverse of FreePortAvailability: writes PortOccupied for each linked input port, then
        ''' for the output port.
        ''' </summary>
        Public Sub AllocatePortAvailability(ByRef outputPort As OutputPort)
            Dim portLink As Link

            For Each portLink In outputPort.Links
                Me.AllocateInputPort(portLink.InputPort)
            Next
            Me.AllocateOutputPort(outputPort)
        End Sub

#Region "Manipulation"
        ''' <summary>
        ''' CInt rounds each coordinate before the pixel-to-index conversion.
        ''' </summary>
        Public Function GetIndexPoint(ByVal value As PointF) As Point
            Return New Point(Me.GetIndexByValueWidth(CInt(value.X)), Me.GetIndexByValueHeight(CInt(value.Y)))
        End Function
        Public Function GetIndexPoint(ByVal value As Point) As Point
            Return New Point(Me.GetIndexByValueWidth(value.X), Me.GetIndexByValueHeight(value.Y))
        End Function
        ''' <summary>
        ''' Returns the centre pixel of each node index.
        ''' </summary>
        Public Function GetValuePoint(ByVal index As Point) As Point
            Return New Point(Me.GetValueByIndexWidth(index.X), Me.GetValueByIndexHeight(index.Y))
        End Function
        ''' <summary>
        ''' Takes node indices. A shared row selects the horizontal check and a shared column the
        ''' vertical one. A diagonal pair matches neither branch, so the function returns False,
        ''' VB's default. Identical points take the horizontal branch and test a single node.
        ''' </summary>
        Public Function IsLineAvalaibleLuxe(ByVal p1 As Point, ByVal p2 As Point) As Boolean
            If p1.Y = p2.Y Then
                Return IsHorizontalAvailableLuxe(p1.Y, p1.X, p2.X)
            ElseIf p1.X = p2.X Then
                Return IsVerticalAvailableLuxe(p1.X, p1.Y, p2.Y)
            End If
        End Function

        ''' <summary>
        ''' Same dispatch as the Luxe version, but with threshold 8, so contour nodes pass.
        ''' </summary>
        Public Function IsLineAvalaible(ByVal p1 As Point, ByVal p2 As Point) As Boolean
            If p1.Y = p2.Y Then
                Return IsHorizontalAvailable(p1.Y, p1.X, p2.X)
            ElseIf p1.X = p2.X Then
                Return IsVerticalAvailable(p1.X, p1.Y, p2.Y)
            End If
        End Function
        ''' <summary>
        ''' fifo applies only to horizontal segments; vertical ones use the plain check.
        ''' </summary>
        Public Function IsLineAvalaible(ByVal p1 As Point, ByVal p2 As Point, ByVal fifo As Boolean) As Boolean
            If p1.Y = p2.Y Then
                Return IsHorizontalAvailable(p1.Y, p1.X, p2.X, fifo)
            ElseIf p1.X = p2.X Then
                Return IsVerticalAvailable(p1.X, p1.Y, p2.Y)
            End If
        End Function

        ''' <summary>
        ''' Width and height are index differences, so a rectangle inside a single cell comes out
        ''' with size 0.
        ''' </summary>
        Public Function GetIndexRectangle(ByVal rect As Rectangle) As Rectangle
            Dim p1, p2 As Point

            p1 = Me.GetIndexPoint(rect.Location)
            p2 = Me.GetIndexPoint(New Point(rect.X + rect.Width, rect.Y + rect.Height))
            Return New Rectangle(p1.X, p1.Y, p2.X - p1.X, p2.Y - p1.Y)
        End Function
        ''' <summary>
        ''' Rounds each consecutive pair of pixel points, converts them to nodes and classifies the
        ''' pair with ImageManager.GetLinkType. Vertical segments overwrite the vertical matrix
        ''' along column p2.X, horizontal ones the horizontal matrix along row p2.Y, and other types
        ''' write nothing. A corner node therefore receives the value in both matrices, and
        ''' overwriting replaces shape, contour or port codes along the path.
        ''' </summary>
        Public Sub UpdateAvailability(ByVal ps As PointF(), ByVal value As Integer)
            Dim p1, p2 As Point
            Dim chEnd As Integer
            Dim i As Integer
            Dim lineType As LineTypes

            If ps Is Nothing Then Exit Sub
            chEnd = ps.GetUpperBound(0)
            If chEnd <= 0 Then Exit Sub

            p1 = Me.GetIndexPoint(Point.Round(ps(0)))
            For i = 1 To chEnd
                p2 = Me.GetIndexPoint(Point.Round(ps(i)))
                lineType = ImageManager.GetLinkType(p1, p2)
                Select Case lineType
                    Case LineTypes.Vertical
                        Me.UpdateVerticalAvailability(p2.X, p1.Y, p2.Y, value)
                    Case LineTypes.Horizontal
                        Me.UpdateHorizontalAvailability(p2.Y, p1.X, p2.X, value)
                End Select
                p1 = p2
            Next
        End Sub

        ''' <summary>
        ''' An input port occupies its own node and the one to its left, clamped at the lower bound.
        ''' Only the horizontal cells are reset; the vertical PortOccupied bit that
        ''' AllocateInputPort ORs in stays until the matrices are rebuilt. Locations outside the
        ''' grid are ignored.
        ''' </summary>
        Public Sub FreeInputPort(ByVal port As InputPort)
            If Me.IsValidLocation(port.PortLocation) Then
                Dim ptIndex As Point = GetIndexPoint(port.PortLocation)
                Me.UpdateHorizontalAvailability(ptIndex.Y, Math.Max(Me.m_HorizontalLowerBound, ptIndex.X - 1), ptIndex.X, Fields.Unoccupied)
            End If
        End Sub

        ''' <summary>
        ''' An output port occupies its own node and the one to its right, capped at the upper
        ''' bound; only the horizontal cells are reset.
        ''' </summary>
        Public Sub FreeOutputPort(ByVal port As OutputPort)
            If Me.IsValidLocation(port.PortLocation) Then
                Dim ptIndex As Point = GetIndexPoint(port.PortLocation)
                Me.UpdateHorizontalAvailability(ptIndex.Y, ptIndex.X, Math.Min(ptIndex.X + 1, Me.m_HorizontalUpperBound), Fields.Unoccupied)
            End If
        End Sub

        ''' <summary>
        ''' Overwrites the two horizontal cells with PortOccupied and ORs the bit into the vertical
        ''' cell of the left neighbour.
        ''' </summary>
        Public Sub AllocateInputPort(ByVal port As InputPort)
            If Me.IsValidLocation(port.PortLocation) Then
                Dim ptIndex As Point = GetIndexPoint(port.PortLocation)
                Dim column As Integer = Math.Max(Me.m_HorizontalLowerBound, ptIndex.X - 1)
                Me.UpdateHorizontalAvailability(ptIndex.Y, column, ptIndex.X, Fields.PortOccupied)
                Me.m_VerticalFields(column, ptIndex.Y) = Me.m_VerticalFields(column, ptIndex.Y) Or Fields.PortOccupied
            End If
        End Sub

        ''' <summary>
        ''' The vertical bit goes on the port's own node, unlike the input port, which uses its left
        ''' neighbour.
        ''' </summary>
        Public Sub AllocateOutputPort(ByVal port As OutputPort)
            If Me.IsValidLocation(port.PortLocation) Then
                Dim ptIndex As Point = GetIndexPoint(port.PortLocation)
                Me.UpdateHorizontalAvailability(ptIndex.Y, ptIndex.X, Math.Min(ptIndex.X + 1, Me.m_HorizontalUpperBound), Fields.PortOccupied)
                Me.m_VerticalFields(ptIndex.X, ptIndex.Y) = Me.m_VerticalFields(ptIndex.X, ptIndex.Y) Or Fields.PortOccupied
            End If
        End Sub

        ''' <summary>
        ''' Converts each point to a node one by one; duplicates are kept and axis alignment is not
        ''' checked.
        ''' </summary>
        Public Function GetIndexPath(ByVal ps As PointF()) As Point()
            Dim result As Point()
            Dim i As Integer

            ReDim result(ps.Length - 1)
            For i = 0 To ps.Length - 1
                result(i) = Me.GetIndexPoint(ps(i))
            Next
            Return result
        End Function
        Public Function GetIndexPath(ByVal ps As Point()) As Point()
            Dim result As Point()
            Dim i As Integer

            ReDim result(ps.Length - 1)
            For i = 0 To ps.Length - 1
                result(i) = Me.GetIndexPoint(ps(i))
            Next
            Return result
        End Function
        ''' <summary>
        ''' Inverse of GetIndexPath: maps each node to its centre pixel.
        ''' </summary>
        Public Function GetValuePath(ByVal ps As Point()) As PointF()
            Dim result As PointF()
            Dim i As Integer

            ReDim result(ps.Length - 1)
            For i = 0 To ps.Length - 1
                result(i) = Me.GetValuePoint(ps(i))
            Next
            Return result
        End Function

        ''' <summary>
        ''' Overwrites, rather than ORs, every node from X1 to X2 inclusive, in either order. No
        ''' clamping is done, so indices outside the matrices raise IndexOutOfRangeException.
        ''' </summary>
        Public Sub UpdateHorizontalAvailability(ByVal verticalIndex As Integer, ByVal X1 As Integer, ByVal X2 As Integer, ByVal value As Integer)
            Dim i As Integer
            Dim s As Integer
            Dim e As Integer

            s = Math.Min(X1, X2)
            e = Math.Max(X1, X2)
            For i = s To e
                m_HorizontalFields(i, verticalIndex) = value
            Next
        End Sub
        ''' <summary>
        ''' Vertical counterpart: overwrites rows Y1..Y2 inclusive in the given column.
        ''' </summary>
        Public Sub UpdateVerticalAvailability(ByVal horizontalIndex As Integer, ByVal Y1 As Integer, ByVal Y2 As Integer, ByVal value As Integer)
            Dim i As Integer
            Dim s As Integer
            Dim e As Integer

            s = Math.Min(Y1, Y2)
            e = Math.Max(Y1, Y2)
            For i = s To e
                m_VerticalFields(horizontalIndex, i) = value
            Next
        End Sub
        ''' <summary>
        ''' Returns 0 when index equals direction or the dual that RegionRectangle.GetDualIndex
        ''' gives for it, and turnWeight otherwise.
        ''' </summary>
        Private Function GetWeightIfTurn(ByVal index As Sides, ByVal direction As Sides, ByVal turnWeight As Integer) As Integer
            If index = direction OrElse index = RegionRectangle.GetDualIndex(direction) Then
                Return 0
            End If
            Return turnWeight
        End Function

#End Region

#Region "Debug"
        ''' <summary>
        ''' Draws 12-pixel red ticks at node centres: a vertical tick where the vertical code is 8
        ''' or more and a horizontal tick where the horizontal code is. Contour and lower codes are
        ''' not drawn.
        ''' </summary>
        Friend Sub Print(ByVal g As System.Drawing.Graphics)
            Dim s As Integer
            Dim e As Integer
            Dim j As Integer
            Dim p As Point
            Dim colors As Color()
            Dim pens As Pen()
            Dim i As Integer
            Dim t As Integer
            Dim y As Integer

            colors = New Color() {Color.Green, Color.LightPink, Color.Red, Color.LightBlue}
            ReDim pens(colors.Length - 1)
            For t = 0 To colors.Length - 1
                pens(t) = New Pen(colors(t))
            Next

            s = Me.m_VerticalLowerBound
            e = Me.m_VerticalUpperBound
            ' A For loop evaluates its limits once on entry, so reusing s and e for the columns
            ' inside does not change the row range.
            For j = s To e
                y = Me.GetValueByIndexHeight(j)
                s = Me.m_HorizontalLowerBound
                e = Me.m_HorizontalUpperBound
                For i = s To e
                    p = New Point(Me.GetValueByIndexWidth(i), y)
                    If Me.m_VerticalFields(i, j) >= Me.ShapeOccupied Then
                        Dim linePen = pens(2)
                        g.DrawLine(linePen, p.X, p.Y - 6, p.X, p.Y + 6)
                    End If
                    If Me.m_HorizontalFields(i, j) >= Me.ShapeOccupied Then
                        Dim linePen = pens(2)
                        g.DrawLine(linePen, p.X - 6, p.Y, p.X + 6, p.Y)
                    End If
                Next
            Next

            ' Every pen created above is disposed, including those never drawn with.
            For Each item As Pen In pens
                item.Dispose()
            Next

        End Sub
#End Region

#Region "Path Management"
        ''' <summary>
        ''' Nothing or a single point gives False. Otherwise the points are rounded to pixels and
        ''' the Point overload is used.
        ''' </summary>
        Public Function IsPathValid(ByRef psf As PointF()) As Boolean
            If psf Is Nothing OrElse psf.GetUpperBound(0) <= 0 Then Return False
            Dim index(psf.GetUpperBound(0)) As Point
            For i As Integer = 0 To psf.GetUpperBound(0)
                index(i) = Point.Round(psf(i))
            Next
            Return (IsPathValid(index))

        End Function

        ''' <summary>
        ''' A single-point or empty array returns True here, unlike the PointF overload. Pixels are
        ''' converted to nodes before the index check.
        ''' </summary>
        Public Function IsPathValid(ByRef ps As Point()) As Boolean
            Dim Length As Integer
            Length = ps.GetUpperBound(0)
            If Length <= 0 Then Return True
            Dim index(Length) As Point
            For k As Integer = 0 To Length
                index(k) = Me.GetIndexPoint(ps(k))
            Next
            Return (IsPathIndexValid(index))
        End Function
        ''' <summary>
        ''' Each consecutive pair must differ on exactly one axis, so a repeated point or diagonal
        ''' step fails, as does any segment with a code of 8 or more. Contour nodes pass, and a
        ''' one-point path returns False.
        ''' </summary>
        Public Function IsPathIndexValid(ByVal ps As Point()) As Boolean
            Dim index As Integer
            Dim p1, p2 As Point

            If ps Is Nothing OrElse ps.Length = 1 Then
                Return False
            Else
                p1 = ps(0)
                For index = 1 To ps.Length - 1
                    p2 = ps(index)
                    If (Math.Abs(p2.X - p1.X) > 0) AndAlso (Math.Abs(p2.Y - p1.Y) = 0) Then
                        If Not Me.IsHorizontalAvailable(p1.Y, p1.X, p2.X) Then
                            Return False
                        End If
                    ElseIf (Math.Abs(p2.X - p1.X) = 0) AndAlso (Math.Abs(p2.Y - p1.Y) > 0) Then
                        If Not Me.IsVerticalAvailable(p1.X, p1.Y, p2.Y) Then
                            Return False
                        End If

                    Else
                        Return False

                    End If
                    p1 = p2
                Next

                Return True

            End If


        End Function
        ''' <summary>
        ''' Converse check: every node on each axis-aligned segment must hold a code of
        ''' ShapeOccupied or more in the matching matrix. The first node below that is returned in
        ''' result as (column, row) with False. Repeated or diagonal pairs are skipped, result is
        ''' untouched on True, and at least one point is required.
        ''' </summary>
        Public Function IsPathIndexSet(ByVal ps As Point(), ByRef result As Point) As Boolean
            Dim p1, p2 As Point
            Dim minValue As Integer
            Dim maxValue As Integer
            Dim j As Integer

            p1 = ps(0)
            For index As Integer = 1 To ps.Length - 1
                p2 = ps(index)
                If (Math.Abs(p2.X - p1.X) > 0) AndAlso (Math.Abs(p2.Y - p1.Y) = 0) Then
                    minValue = Math.Min(p1.X, p2.X)
                    maxValue = Math.Max(p1.X, p2.X)
                    For j = minValue To maxValue
                        If Me.m_HorizontalFields(j, p2.Y) < Me.ShapeOccupied Then
                            result = New Point(j, p2.Y)
                            Return False
                        End If
                    Next
                ElseIf (Math.Abs(p2.X - p1.X) = 0) AndAlso (Math.Abs(p2.Y - p1.Y) > 0) Then
                    minValue = Math.Min(p1.Y, p2.Y)
                    maxValue = Math.Max(p1.Y, p2.Y)
                    For j = minValue To maxValue
                        If Me.m_VerticalFields(p2.X, j) < Me.ShapeOccupied Then
                            result = New Point(p2.X, j)
                            Return False
                        End If
                    Next
                End If
                p1 = p2
            Next

            Return True

        End Function
        ''' <summary>
        ''' Moves a pixel to the centre of its cell: with step 10 and location 0, 37 becomes 35 and
        ''' 41 becomes 45.
        ''' </summary>
        Public Function SnapLinkPoint(ByVal p As Point) As Point
            Return Me.GetValuePoint(GetIndexPoint(p))
        End Function

        ''' <summary>
        ''' The PointF overload rounds first, so its result always has whole-number coordinates.
        ''' </summary>
        Public Function SnapLinkPoint(ByVal p As PointF) As PointF
            Return CType(Me.SnapLinkPoint(Point.Round(p)), PointF)
        End Function

        ''' <summary>
        ''' Copies Length cells from startPoint, downward when vertical and rightward otherwise,
        ''' into buffer from startIndex, zeroing each one. The buffer must hold startIndex + Length
        ''' entries and is the only copy of the cleared codes.
        ''' </summary>
        Friend Sub FreeWithBuckup(ByVal startPoint As Point, ByVal Length As Integer, ByVal vertical As Boolean, ByRef buffer As Integer(), ByVal startIndex As Integer)
            Dim index As Integer
            If vertical Then
                For index = 0 To Length - 1
                    buffer(startIndex + index) = Me.m_VerticalFields(startPoint.X, startPoint.Y + index)
                    Me.m_VerticalFields(startPoint.X, startPoint.Y + index) = 0
                Next
            Else
                For index = 0 To Length - 1
                    buffer(startIndex + index) = Me.m_HorizontalFields(startPoint.X + index, startPoint.Y)
                    Me.m_HorizontalFields(startPoint.X + index, startPoint.Y) = 0
                Next
            End If
        End Sub

        ''' <summary>
        ''' Must be called with the same startPoint, Length, vertical and startIndex as
        ''' FreeWithBuckup. It writes back unconditionally, overwriting anything stored in those
        ''' cells in between.
        ''' </summary>
        Friend Sub RestoreWithBuckup(ByVal startPoint As Point, ByVal Length As Integer, ByVal vertical As Boolean, ByVal buffer As Integer(), ByVal startIndex As Integer)
            Dim index As Integer

            If vertical Then
                For index = 0 To Length - 1
                    Me.m_VerticalFields(startPoint.X, startPoint.Y + index) = buffer(startIndex + index)
                Next
            Else
                For index = 0 To Length - 1
                    Me.m_HorizontalFields(startPoint.X + index, startPoint.Y) = buffer(startIndex + index)
                Next
            End If

        End Sub

#End Region


    End Class

End Namespace
