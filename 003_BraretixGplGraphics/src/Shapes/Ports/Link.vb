' Represents one connection from an output port to an input port and routes it as an orthogonal
' polyline around other blocks. CreatePath pads both blocks' bounds and calls the shared
' GetBasicPath. That router picks a route family, searches the Fields occupancy grid in cell
' indices, and converts the result back to pixels. Assigning Path realigns the end X values, then
' CreateRegion rebuilds the hit-test regions, the segment rectangles and the rounded GraphicsPath
' that Paint draws. A one-element path is the common failure and no-route signal. MinDistance is
' shared, and each construction resets it for the static routines.
Imports Braretix.Gpl.Graphics.Shapes.Ports
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Graphics.Edit
Imports Braretix.Gpl.Graphics.Edit.Enums
Imports Braretix.Gpl.Graphics.Edit.Links.LinkManager
Imports Braretix.Gpl.Graphics.Edit.Formats.PointManager
Imports System.Drawing.Drawing2D

Namespace Shapes.Ports
    ''' <summary>
    ''' Owns GDI+ objects (three Region instances and a GraphicsPath) that Dispose releases. After
    ''' Dispose most members dereference fields that are Nothing, so callers check Disposed before
    ''' using the link again.
    ''' </summary>
    Public Class Link
        Implements IDisposable

#Region "Constants"
        Private Const NumberStart As Integer = 2
        ''' <summary>
        ''' Padding in pixels that GetInputRectangle and GetOutputRectangle add around a block's
        ''' bounds, and the inset used by ArePortsOutside. It also sets the tag offset of 9
        ''' (LinkDistance - 3) in the private GetAdjusteredPath.
        ''' </summary>
        Private Const LinkDistance As Integer = 12
        ''' <summary>
        ''' Twice the padding, 24 pixels. GetBasicPath needs out.Right + DoubleDistance &lt;=
        ''' in.Left before it tries a Z route, and the U-path searches use it to keep vertical legs
        ''' clear of the input block's left edge.
        ''' </summary>
        Private Const DoubleDistance As Integer = LinkDistance * 2
        ''' <summary>
        ''' Number of grid cells searched beyond a base index. It is passed through GetHMaxValue,
        ''' GetHMinValue, GetVMinValue and GetVMaxValue to bound the detour searches.
        ''' </summary>
        Private Const Deep As Integer = 40
#End Region 'Constants


        Friend Const SystemScallOn As Boolean = True

        ''' <summary>
        ''' Used by PrintPath to write point lists at debug level under the editor's logger name.
        ''' </summary>
        Protected Property Logger As NLog.Logger = NLog.LogManager.GetLogger(Utils.LoggerNameProvider.Edit)

#Region "Fields"
        Private m_InputPort As Port
        Private m_OutputPort As Port
        ''' <summary>
        ''' Routed points in pixels, starting at the input port and ending at the output port. A
        ''' single element means no route; the constructor starts it as one empty point.
        ''' </summary>
        Private m_Path() As Drawing.PointF
        ''' <summary>
        ''' Semi-transparent black (alpha 80) until a caller sets BackColor.
        ''' </summary>
        Private m_BackColor As Color = Color.FromArgb(80, 0, 0, 0)
        Private m_Border As Integer = 3
        Private m_PaintValue As Boolean
        Private m_Value As String = String.Empty
        ''' <summary>
        ''' Receives the previous Value each time Value is set, so exactly one earlier value is
        ''' kept.
        ''' </summary>
        Private m_OldValue As String = String.Empty

        ''' <summary>
        ''' Shared by every Link. The constructor overwrites it, and the static path builders read
        ''' it through MinDistance, so their spacing follows the most recently built link.
        ''' </summary>
        Private Shared m_MinDistance As Integer = 10

        Private m_Size As New Size(0, 0)
        ''' <summary>
        ''' Union of the rectangles of vertical segments. IsTouched checks the horizontal region
        ''' first, so a point covered by both reports as horizontal.
        ''' </summary>
        Private m_VerticalRegion As New Region
        Private m_HorizontalRegion As New Region
        ''' <summary>
        ''' Union of the vertical and horizontal regions, used by IntersectWith for rectangle and
        ''' shape tests.
        ''' </summary>
        Private m_Region As New Region
        Private m_IsSelected As Boolean = False
        Private m_GlobalManager As GlobalManager
        ''' <summary>
        ''' One rectangle per path segment in path order. CreateRegion rebuilds it and
        ''' IntersectWith(Region) tests it.
        ''' </summary>
        Private m_RectCollection As New List(Of System.Drawing.RectangleF)
        Private m_IsChecked As Boolean
        ''' <summary>
        ''' Drawn outline of the path. MakeGraphicsPathArc resets and refills it whenever
        ''' CreateRegion runs, so the instance itself is kept across path changes.
        ''' </summary>
        Private m_GraphicsPath As New System.Drawing.Drawing2D.GraphicsPath
        Private m_Disposed As Boolean = False

        Private m_LeftRectangle As Rectangle
        Private m_RightRectangle As Rectangle
        Private m_IndexPath() As Point

        ''' <summary>
        ''' Model-side link this graphic stands for; Dispose clears the reference.
        ''' </summary>
        Private WithEvents m_LogicLink As Model.Shapes.Blocks.Link

        ''' <summary>
        ''' Stores a cell-index path supplied from outside; no method in this class fills it.
        ''' </summary>
        Public Property IndexPath() As Point()
            Get
                Return m_IndexPath
            End Get
            Set(ByVal value() As Point)
                m_IndexPath = value
            End Set
        End Property

        Public Property LeftRectangle() As Rectangle
            Get
                Return m_LeftRectangle
            End Get
            Set(ByVal value As Rectangle)
                m_LeftRectangle = value
            End Set
        End Property

        Public Property RightRectangle() As Rectangle
            Get
                Return m_RightRectangle
            End Get
            Set(ByVal value As Rectangle)
                m_RightRectangle = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the live region object, not a copy. CreateRegion empties and refills it in
        ''' place, and Dispose disposes it.
        ''' </summary>
        Public ReadOnly Property HorizontalRegion() As Region
            Get
                Return m_HorizontalRegion
            End Get
        End Property

        Public ReadOnly Property VerticalRegion() As Region
            Get
                Return m_VerticalRegion
            End Get
        End Property

        Public ReadOnly Property Disposed As Boolean
            Get
                Return Me.m_Disposed
            End Get

        End Property

        ''' <summary>
        ''' Resolves through m_GlobalManager on each access, and Dispose sets that field to Nothing.
        ''' </summary>
        Private ReadOnly Property ColorManager As Edit.Colors.ColorManager
            Get
                Return Me.m_GlobalManager.ColorManager
            End Get
        End Property

        ''' <summary>
        ''' Private copy of the graphicsPath
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend ReadOnly Property GraphicsPath() As System.Drawing.Drawing2D.GraphicsPath
            Get
                ' Returns the instance this link owns, not a copy. CreateRegion resets and refills
                ' it in place, so a held reference follows later path changes, and it is disposed
                ' by Dispose.
                Return Me.m_GraphicsPath
            End Get
        End Property


        Friend ReadOnly Property RectCollection As List(Of System.Drawing.RectangleF)
            Get
                ' The same list instance that CreateRegion clears and refills. Dispose clears it
                ' and drops the reference, so this returns Nothing afterwards.
                Return Me.m_RectCollection
            End Get
        End Property


        Friend Property IsChecked As Boolean
            Get
                Return Me.m_IsChecked
            End Get
            Set(ByVal value As Boolean)
                Me.m_IsChecked = value
            End Set
        End Property

        Public Property Selected() As Boolean
            Get
                Return Me.m_IsSelected
            End Get
            Friend Set(ByVal value As Boolean)
                ' Only code in the assembly can change selection. Paint draws the selected colours
                ' when this is True and the caller passes paintSelection.
                Me.m_IsSelected = value

            End Set
        End Property

        Public Property InputPort() As Port
            Get
                Return Me.m_InputPort
            End Get
            Set(ByVal value As Port)
                ' Assigning a port does not reroute the link; call CreatePath or assign Path
                ' afterwards so the regions and drawing follow.
                Me.m_InputPort = value
            End Set
        End Property

        Public Property OutputPort() As Port
            Get
                Return Me.m_OutputPort
            End Get
            Set(ByVal value As Port)
                Me.m_OutputPort = value
            End Set
        End Property

        Public Property BackColor() As Drawing.Color
            Get
                Return Me.m_BackColor
            End Get
            Set(ByVal value As Drawing.Color)
                Me.m_BackColor = value
            End Set
        End Property

        Public Property Border() As Integer
            Get
                Return Me.m_Border
            End Get
            Set(ByVal value As Integer)
                Me.m_Border = value
            End Set
        End Property

        Friend Shared Property MinDistance() As Integer
            Get
                Return m_MinDistance
            End Get
            Set(ByVal value As Integer)
                ' Changes the spacing for every Link, including routes the static builders compute
                ' later. The next constructor call replaces it again.
                m_MinDistance = value
            End Set
        End Property

        Public Property Value() As String
            Get
                Return Me.m_Value
            End Get
            Set(ByVal value As String)
                ' Order matters: the current text is saved before it is replaced.
                m_OldValue = m_Value
                Me.m_Value = value
            End Set
        End Property

        Public ReadOnly Property LogicLink() As Model.Shapes.Blocks.Link
            Get
                Return Me.m_LogicLink
            End Get
        End Property

        Friend ReadOnly Property Region() As Region
            Get
                Return Me.m_Region
            End Get
        End Property

        Friend Property Path() As Drawing.PointF()
            Get
                Return Me.m_Path
            End Get
            Set(ByVal value As Drawing.PointF())
                ' Arrays are reference types, so the end X values are rewritten in the array the
                ' caller passed. When either port is Nothing the points are stored unchanged;
                ' otherwise the ports are cast to InputPort and OutputPort.
                Me.m_Path = GetAdjusteredPath(value, CType(Me.InputPort, InputPort), CType(Me.OutputPort, OutputPort))
                ' Regions, segment rectangles and the GraphicsPath are all derived from m_Path
                ' here. If elements of the stored array are changed later, call UpdateRegion to
                ' keep hit tests and painting in step.
                Me.CreateRegion()
            End Set
        End Property
#End Region 'Fields

        ''' <summary>
        ''' Accepts a polyline when each consecutive pair is at least one pixel apart by
        ''' DistancePoint and moves along one axis, allowing up to one pixel of drift on the other.
        ''' (0,0)→(0.5,20) passes, while (0,0)→(5,3) fails because both offsets exceed 1. p(0) is
        ''' read first, so the array needs one element; a single point passes.
        ''' </summary>
        Private Function IsPathValid(ByVal p() As Drawing.PointF) As Boolean
            Dim previousPoint As Drawing.PointF = p(0)
            Dim currentPoint As Drawing.PointF
            For j As Integer = 1 To p.Length - 1
                currentPoint = p(j)
                If Edit.Formats.PointManager.DistancePoint(previousPoint, currentPoint) < 1 Then
                    Return False
                End If
                If Math.Abs(previousPoint.X - currentPoint.X) > 1 AndAlso Math.Abs(previousPoint.Y - currentPoint.Y) > 1 Then
                    Return False
                End If
                previousPoint = currentPoint
            Next
            Return True
        End Function

#Region "Constructor"
        ''' <summary>
        ''' Takes the model link, the editor's global manager and both ports, and sets the shared
        ''' minimum spacing used by all links. No route is computed here. The path starts as one
        ''' empty point, so the regions stay empty and Paint treats the link as unrouted until
        ''' CreatePath or a Path assignment.
        ''' </summary>
        Public Sub New(ByVal link As Model.Shapes.Blocks.Link, gManager As GlobalManager, ByVal inputPort As Port, ByVal outputPort As Port, ByVal minDistance As Integer)
            Me.m_GlobalManager = gManager
            Me.m_InputPort = inputPort
            Me.m_OutputPort = outputPort
            ' Shared field: this also changes the spacing that every other Link and the static
            ' routers use.
            m_MinDistance = minDistance
            Me.m_LogicLink = link
            Me.m_Path = New Drawing.PointF() {Drawing.PointF.Empty}
        End Sub
#End Region 'Constructor

#Region "Functions And Methods"
        ''' <summary>
        ''' Dispose Method
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Each release is guarded by a Nothing test, so a second call finds Nothing and skips
            ' the releases.
            If Me.m_GraphicsPath IsNot Nothing Then
                Me.m_GraphicsPath.Dispose()
                Me.m_GraphicsPath = Nothing
            End If

            If Me.m_RectCollection IsNot Nothing Then
                ' The list is cleared before the reference is dropped because RectCollection hands
                ' the same list to other code.
                Me.m_RectCollection.Clear()
                Me.m_RectCollection = Nothing
            End If

            Me.m_InputPort = Nothing
            Me.m_OutputPort = Nothing

            If Me.m_Region IsNot Nothing Then
                Me.m_Region.Dispose()
                Me.m_Region = Nothing
            End If

            If Me.m_VerticalRegion IsNot Nothing Then
                Me.m_VerticalRegion.Dispose()
                Me.m_VerticalRegion = Nothing
            End If
            If Me.m_HorizontalRegion IsNot Nothing Then
                Me.m_HorizontalRegion.Dispose()
                Me.m_HorizontalRegion = Nothing
            End If

            Me.m_InputPort = Nothing
            Me.m_OutputPort = Nothing
            Me.m_Path = Nothing
            Me.m_LogicLink = Nothing
            ' Assigning Nothing to a Color structure resets it to its default value, Color.Empty.
            Me.m_BackColor = Nothing
            Me.m_GlobalManager = Nothing

            ' Read through Disposed by callers that must not touch the link after release.
            Me.m_Disposed = True
        End Sub
        ''' <summary>
        ''' Update the region of current link
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub UpdateRegion()
            ' Rebuilds from the current m_Path without rerunning GetAdjusteredPath, unlike the
            ' Path setter. Use it after editing the stored points in place.
            Me.CreateRegion()
        End Sub
        ''' <summary>
        ''' Return preference value for numerization
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function GetPreferenceValue() As Point
            ' Each axis is computed on its own from the two port locations and s, the Intersection
            ' size width. If the output coordinate exceeds the input one, the result is input + s.
            ' Otherwise it is output + (s \ 2) * ((input - output) \ s), using truncating integer
            ' division. Example with s = 10, input X 100 and output X 40: 60 \ 10 = 6, then 5 * 6
            ' = 30, so X = 70. With output X 150 the result is 110.
            Dim p As Point
            Dim s As Integer = Me.m_GlobalManager.Size(Sizes.Intersection).Width
            Dim iValue, oValue As Integer
            ' CInt rounds the port coordinates, using banker's rounding at .5.
            iValue = CInt(Me.m_InputPort.PortLocation.X)
            oValue = CInt(Me.m_OutputPort.PortLocation.X)
            If oValue > iValue Then
                p.X = iValue + s

            Else
                ' This branch divides by s, so it needs a nonzero Intersection width. Equal
                ' coordinates give output + 0.
                p.X = oValue + (s \ 2) * ((iValue - oValue) \ s)

            End If

            iValue = CInt(Me.m_InputPort.PortLocation.Y)
            oValue = CInt(Me.m_OutputPort.PortLocation.Y)
            If oValue > iValue Then
                p.Y = iValue + s

            Else
                p.Y = oValue + (s \ 2) * ((iValue - oValue) \ s)

            End If
            Return p
        End Function


        ''' <summary>
        ''' Determines whether this instance contains the specified value.
        ''' </summary>
        ''' <param name="value">The value.</param>
        ''' <returns></returns>
        Public Overloads Function Contains(ByVal value As IOutputPort) As Boolean
            ' Compares by reference against the output port's logic port only; the input side is
            ' not consulted.
            Return Me.m_OutputPort.LogicPort Is value
        End Function

        ''' <summary>
        ''' Creates the path.
        ''' </summary>
        ''' <param name="shapeList">The shape list.</param>
        ''' <remarks></remarks>
        Public Sub CreatePath(ByVal shapeList As ShapeCollection)
            ' The blocks are padded differently per side before the router sees them: the input
            ' block grows to the right, the output block to the left, and both grow 12 pixels up
            ' and down.
            Dim rIn As Rectangle = Link.GetInputRectangle(Me.m_InputPort.Parent.GetBounds)
            Dim rOut As Rectangle = Link.GetOutputRectangle(Me.m_OutputPort.Parent.GetBounds)

            ' Assigning through Path rather than m_Path runs GetAdjusteredPath and CreateRegion. A
            ' failed route arrives as a one-element array and leaves the link in the no-path
            ' state.
            Me.Path = Link.GetBasicPath(Me.m_GlobalManager,
                   Me.m_GlobalManager.Fields,
                   Point.Round(Me.InputPort.PortLocation),
                   Point.Round(Me.OutputPort.PortLocation),
                   rIn,
                   rOut,
                   shapeList)

        End Sub
        ''' <summary>
        ''' Returns the points of the path according with the given start point
        ''' </summary>
        ''' <param name="startPoint">The start point.</param>
        ''' <param name="manager">The manager.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function GetPoints(ByVal startPoint As Point, ByVal manager As GlobalManager) As PointF()
            ' Passes the current path to PointManager.GetZoomRegion with a factor of 1 and both
            ' flags False, relative to startPoint. The manager argument, not m_GlobalManager,
            ' supplies the PointManager.
            Return manager.PointManager.GetZoomRegion(Me.Path, startPoint, 1, False, False)
        End Function

        Public Sub Paint(ByRef g As Drawing.Graphics, ByVal shapeList As ShapeCollection, ByRef paintSelection As Boolean, ByRef IsPaintNewPath As Boolean, ByRef paintShadow As Boolean)
            ' Skipped after Dispose, because Dispose sets m_Path to Nothing.
            If Me.Path IsNot Nothing Then
                ' The selected look needs both the caller's paintSelection flag and Selected.
                ' Ports are then drawn whatever GlobalManager.PaintPort says, because the last
                ' argument is True.
                If paintSelection AndAlso Me.Selected Then
                    ' With PaintPort on, the port border uses PortSelectBord and the fill uses
                    ' PortSelect. With it off, both use LinkSelect. Alpha is forced to 255 in both
                    ' cases.
                    Dim portBordColor As Color = Color.FromArgb(255, Me.ColorManager.Color(If(Me.m_GlobalManager.PaintPort, Edit.Enums.Colors.PortSelectBord, Edit.Enums.Colors.LinkSelect)))
                    Dim portBackColor As Color = Color.FromArgb(255, Me.ColorManager.Color(If(Not Me.m_GlobalManager.PaintPort, Edit.Enums.Colors.LinkSelect, Edit.Enums.Colors.PortSelect)))
                    Me.Paint(g, Me.ColorManager.Pen(Edit.Enums.Colors.LinkSelect), Me.ColorManager.Brush(portBackColor), Me.ColorManager.Pen(portBordColor), paintShadow, True)
                    Return
                End If
                ' Unselected links use LinkBack for the line, and draw their ports only when
                ' PaintPort is set.
                Me.Paint(g, Me.ColorManager.Pen(Edit.Enums.Colors.LinkBack), Me.ColorManager.Brush(Edit.Enums.Colors.PortBack), Me.ColorManager.Pen(Edit.Enums.Colors.ShapeBord), paintShadow, Me.m_GlobalManager.PaintPort)
            End If
        End Sub

        Public Sub Paint(ByRef g As Drawing.Graphics, ByVal penLink As Pen, ByVal brushport As Brush, ByVal penport As Pen, ByRef paintShadow As Boolean, ByVal paintPort As Boolean)
            ' An upper bound of 0 means a single-point path. MakeGraphicsPathArc leaves the
            ' GraphicsPath empty in that case, so PaintPath draws nothing and the ports carry the
            ' visual instead.
            Dim noPath As Boolean = Me.Path.GetUpperBound(0) = 0
            ' The line is drawn first, so the values and ports painted afterwards sit on top of
            ' it.
            Me.PaintPath(g, penLink, Me.m_GlobalManager.Percent, paintShadow)
            ' The output's value (a debugged program's), also at the input's end with far debug values.
            Me.m_OutputPort.PaintValue(g, True)
            If Me.m_GlobalManager.DisplayFarDebugValues Then Me.m_InputPort.PaintValue(g, True)
            ' Unrouted links draw their ports even when paintPort is False, then add the no-path
            ' handles that IsTouched hit-tests.
            If paintPort OrElse noPath Then
                Me.m_InputPort.Paint(g, brushport, penport)
                Me.m_OutputPort.Paint(g, brushport, penport)
            End If
            If noPath Then
                Me.m_InputPort.PaintNoPath(g, brushport, penport)
                Me.m_OutputPort.PaintNoPath(g, brushport, penport)
            End If
        End Sub

        Public Function MouseAtRegion(ByVal e As Point) As Edit.Mouse.MouseRegionEventArgs
            ' IsTouched returns MouseInShape flags. The moving-side bits tell which end is under
            ' the pointer, and the input side is checked first.
            Dim args As New Edit.Mouse.MouseRegionEventArgs(Me.IsTouched(e), Me)
            If (args.Index And MouseInShape.LinkMovingSideInput) > 0 Then
                args.Port = Me.InputPort
            ElseIf (args.Index And MouseInShape.LinkMovingSideOutput) > 0 Then
                args.Port = Me.OutputPort
            End If
            Return args
        End Function

        ''' <summary>
        ''' Tries to widen short horizontal stubs at both ends of a path of five or more points. For
        ''' the start, it takes the first four points and, if the first run is no longer than the
        ''' LinkPath width, steps the next vertical leg left until Fields.IsPathValid accepts the
        ''' window. The end does the same with the last four points, stepping right. When the end
        ''' segment is a tall drop, a duplicated end point is inserted. value(3) is read, so at
        ''' least four points are needed.
        ''' </summary>
        Private Function PushMorethanFourPoints(ByVal value() As Drawing.PointF) As PointF()
            Dim result(3) As PointF
            Dim isRelocationDone As Boolean = False
            ' Horizontal run of the first segment; a run no longer than the LinkPath width is
            ' treated as too short.
            Dim dX As Double = Math.Abs(value(0).X - value(1).X)
            Dim lineLenghtMargin As Size = Me.m_GlobalManager.Size(Edit.Enums.Sizes.LinkPath)
            If dX <= lineLenghtMargin.Width Then
                'push first segment to the top or the bottom
                Dim i As Integer
                For i = 0 To 3
                    result(i) = value(i)
                Next
                Dim dY As Double = Math.Abs(value(0).Y - value(1).Y)
                lineLenghtMargin = Me.m_GlobalManager.Size(Edit.Enums.Sizes.LinkPath)
                ' If the first segment is a tall vertical, the window shifts one slot right.
                ' result(0) and result(1) then both hold value(0), and the later move applies to
                ' the legs that follow the start point.
                If dY >= lineLenghtMargin.Height Then
                    isRelocationDone = True
                    'move
                    For i = 3 To 1 Step -1
                        result(i) = result(i - 1)
                    Next

                End If
                'case if
                If Math.Abs(result(1).X - result(2).X) < 0.5 Then
                    ' Up to six tries, each one LinkPath width further left. With width 12, a leg
                    ' at X 200 is tried at 188, 176, 164, 152, 140 and 128, and result(2) follows
                    ' result(1).
                    For j As Integer = 0 To 5
                        result(1).X -= Me.m_GlobalManager.Size(Edit.Enums.Sizes.LinkPath).Width
                        result(2).X = result(1).X
                        If Me.m_GlobalManager.Fields.IsPathValid(result) Then
                            If isRelocationDone Then
                                'Need to add a fifth Point
                                Dim res(value.Length) As PointF
                                For k As Integer = 1 To value.Length
                                    res(k) = value(k - 1)
                                Next
                                res(0) = res(1)
                                value = res


                            End If
                            'set path
                            value(1) = result(1)
                            value(2) = result(2)
                            Exit For
                        End If
                    Next
                End If
            End If
            'push end line
            For i As Integer = 0 To 3
                result(i) = value(value.Length + i - 4)
            Next

            dX = Math.Abs(result(2).X - result(3).X)
            lineLenghtMargin = Me.m_GlobalManager.Size(Edit.Enums.Sizes.LinkPath)
            If dX <= lineLenghtMargin.Width Then
                'push last segment to the top or the bottom
                Dim dY As Double = Math.Abs(result(3).Y - result(2).Y)
                lineLenghtMargin = Me.m_GlobalManager.Size(Edit.Enums.Sizes.LinkPath)
                ' A drop of at least the LinkPath height shifts the window left. A shorter drop
                ' clears isRelocationDone, so a start-side relocation does not append an end
                ' point.
                If dY >= lineLenghtMargin.Height Then
                    isRelocationDone = True

                    'move
                    For i As Integer = 0 To 2
                        result(i) = result(i + 1)
                    Next

                Else
                    'not relocated
                    isRelocationDone = False
                End If

                'case if
                If Math.Abs(result(1).X - result(2).X) < 0.5 Then
                    For j As Integer = 0 To 5
                        ' Mirrors the start side but steps the leg right by the LinkPath width, up
                        ' to six times.
                        result(1).X += Me.m_GlobalManager.Size(Edit.Enums.Sizes.LinkPath).Width
                        result(2).X = result(1).X
                        If Me.m_GlobalManager.Fields.IsPathValid(result) Then
                            If isRelocationDone Then
                                'Need to add a fifth Point
                                Dim res(value.Length) As PointF
                                For i As Integer = 0 To value.Length - 1
                                    res(i) = value(i)
                                Next
                                ' Appends a copy of the last point, so the moved pair lands at
                                ' Length - 3 and Length - 2 of the longer array.
                                res(value.Length) = value(value.Length - 1)
                                value = res


                            End If
                            'set path
                            value(value.Length - 3) = result(1)
                            value(value.Length - 2) = result(2)
                            Exit For
                        End If
                    Next
                End If
            End If

            ' The caller receives either the original array changed in place or a new, longer
            ' array.
            Return value


        End Function

        ''' <summary>
        ''' Pushes the recentrate.
        ''' </summary>
        ''' <remarks></remarks>
        Private Function PushAlgorithm(ByVal value() As Drawing.PointF) As PointF()
            ' Dispatches by point count: fewer than four points come back unchanged, exactly four
            ' go to PushFourPoints, and five or more go to PushMorethanFourPoints.
            Dim ln As Integer = value.Length
            If ln < 4 Then
                Return value
            End If
            If ln = 4 Then
                Return PushFourPoints(value)
            Else
                Return PushMorethanFourPoints(value)
            End If

        End Function

        ''' <summary>
        ''' Handles a four-point Z whose first and last segments are horizontal and whose first run
        ''' is at most the LinkPath width w. It slides the middle vertical leg one pixel at a time
        ''' from value(0).X + sign*w to value(3).X - sign*w and returns the first position
        ''' Fields.IsPathValid accepts. With input X 100, output X 40 and w 12, sign is -1, so X 88
        ''' down to 52 is tried. If no position fits, the original X is restored. The array is
        ''' changed in place.
        ''' </summary>
        Private Function PushFourPoints(ByVal value() As Drawing.PointF) As PointF()

            If value(0).Y = value(1).Y Then
                If value(2).Y = value(3).Y Then
                    'case if
                    If Math.Abs(value(0).X - value(1).X) <= m_GlobalManager.Size(Edit.Enums.Sizes.LinkPath).Width Then
                        Dim oldRef As Single = value(1).X
                        Dim sign As Integer = Math.Sign(value(3).X - value(0).X)

                        Dim diffX As Integer = sign * m_GlobalManager.Size(Edit.Enums.Sizes.LinkPath).Width
                        For i As Integer = CInt(value(0).X + diffX) To CInt(value(3).X - diffX) Step sign
                            value(1).X = i
                            value(2).X = i
                            If m_GlobalManager.Fields.IsPathValid(value) Then
                                Return value
                            End If

                        Next
                        value(1).X = oldRef
                        value(2).X = oldRef
                    End If
                End If
            End If

            Return value
        End Function
#End Region 'Functions And Methods

#Region "Path creation"

#Region "Regions"

        ''' <summary>
        ''' Builds the six-point skeleton used by the Graphics-based routers. ps(0) is the input
        ''' point and ps(5) the output point. ps(1) lies 2 × MinDistance left of the input on its
        ''' row, ps(4) lies 2 × MinDistance right of the output on its row, ps(2) shares ps(1)'s X,
        ''' and ps(3) copies ps(4). ps(2).Y stays 0, so every caller must set it. With MinDistance
        ''' 10, input (300,50) and output (100,80), ps(1) is (280,50) and ps(4) is (120,80).
        ''' </summary>
        Private Shared Function InitPointArray(ByVal InputPoint As PointF, ByVal OutputPoint As PointF) As PointF()
            Dim ps(5) As PointF
            ps(0) = InputPoint
            ps(5) = OutputPoint
            ps(1).Y = ps(0).Y

            ps(1).X = ps(0).X - MinDistance * 2
            ps(4).X = ps(5).X + MinDistance * 2

            ps(4).Y = ps(5).Y
            ps(2).X = ps(1).X
            ps(3).X = ps(4).X
            ps(3).Y = ps(5).Y
            Return ps
        End Function

#End Region 'Regions

#Region "Basic Paths"

        ''' <summary>
        ''' Older router that picks a six- or eight-point template from the relative placement of
        ''' the two rectangles. Only GetPathInOutOutIn, GetPathOutInOutIn and GetPathOutIn consult
        ''' the grid or shape list; the others are pure geometry. DrawLink uses it while a link is
        ''' being created. The Graphics is needed by the region-bounds calls in GetPathInOut and
        ''' GetPathIntersectCase.
        ''' </summary>
        Public Shared Function GetBasicPath(ByRef g As Drawing.Graphics, ByRef fields As Edit.Links.Fields, ByRef pointInput As Point, ByRef pointOutput As Point, ByRef rectInput As Rectangle, ByRef rectOutput As Rectangle, ByRef shapelist As ShapeCollection) As PointF()
            Dim result() As PointF
            'Check if the rectangles are intersected
            If rectInput.IntersectsWith(rectOutput) = False Then
                '[case 1:] more then 24 gap above the output shape
                If rectInput.Y + rectInput.Height + MinDistance * 2 < rectOutput.Y Then
                    ' The output block also lies clear to the left, so a turn column is searched
                    ' between the two stubs.
                    If rectOutput.X + rectOutput.Width + MinDistance * 2 < rectInput.X Then
                        result = Link.GetPathInOutOutIn(fields, pointInput, pointOutput, rectInput, rectOutput, shapelist)
                    Else
                        'the result path consist of two segments by using segoring to confirm the segment
                        result = GetPathInOutNotOutIn(pointInput, pointOutput, rectInput, rectOutput, shapelist)
                    End If

                ElseIf rectOutput.Y + rectOutput.Height + MinDistance * 2 < rectInput.Y Then

                    If rectOutput.X + rectOutput.Width + MinDistance * 2 < rectInput.X Then
                        result = Link.GetPathOutInOutIn(fields, pointInput, pointOutput, rectInput, rectOutput, shapelist)
                    Else
                        'the result path consist of two segments by using segoring to confirm the segment
                        result = GetPathOutInNotOutIn(pointInput, pointOutput, rectInput, rectOutput, shapelist)
                    End If

                ElseIf rectInput.X + rectInput.Width < rectOutput.X Then
                    ' The input block lies wholly left of the output block, so the link runs
                    ' backwards and is routed around both blocks by cost.
                    result = Link.GetPathInOut(g, pointInput, pointOutput, rectInput, rectOutput)

                ElseIf rectOutput.X + rectOutput.Width + MinDistance * 2 < rectInput.X Then
                    ' The output block is clear to the left with the full 2 × MinDistance margin.
                    result = Link.GetPathOutIn(fields, pointInput, pointOutput, rectInput, rectOutput, shapelist)

                ElseIf rectOutput.X + rectOutput.Width < rectInput.X Then
                    ' The gap is 1 to 2 × MinDistance pixels wide; GetPathOutInShort gives up when
                    ' it is MinDistance or less.
                    result = Link.GetPathOutInShort(pointInput, pointOutput, rectInput, rectOutput)

                Else
                    ' The blocks neither intersect nor leave a usable gap, so the overlap router
                    ' handles them.
                    result = Link.GetPathIntersectCase(g, pointInput, pointOutput, rectInput, rectOutput)
                End If

            Else
                ' The padded rectangles intersect.
                result = Link.GetPathIntersectCase(g, pointInput, pointOutput, rectInput, rectOutput)
            End If

            Return result
        End Function

        ''' <summary>
        ''' get new path had been push 
        ''' </summary>
        ''' <param name="Manager"></param>
        ''' <param name="fields"></param>
        ''' <param name="pointInput"></param>
        ''' <param name="pointOutput"></param>
        ''' <param name="rectInput"></param>
        ''' <param name="rectOutput"></param>
        ''' <param name="shapelist"></param>
        ''' <returns></returns>
        Public Shared Function GetBasicPath(ByVal manager As GlobalManager, ByRef fields As Edit.Links.Fields, ByRef pointInput As Point, ByRef pointOutput As Point, ByRef [in] As Rectangle, ByRef out As Rectangle, ByRef shapelist As ShapeCollection) As PointF()
            ' Grid router used for real links. If the ports are on the same row (under one pixel
            ' apart) with the input right of the output, a straight two-point path is used when
            ' the columns are at most 2 apart or the cells between are free. Otherwise the
            ' rectangles decide: a DoubleDistance gap with the output on the left tries Z, then
            ' Omega; vertically separated blocks get S; input left of output gets SH; anything
            ' else gets U. Overlapping blocks with a port inside the other's inset get no route.
            If Math.Abs(pointInput.Y - pointOutput.Y) < 1 AndAlso pointInput.X > pointOutput.X Then
                Dim rOut As Point = fields.GetIndexPoint(pointOutput)
                Dim rIn As Point = fields.GetIndexPoint(pointInput)
                ' IsLineAvalaible checks from one cell right of the output to one cell left of the
                ' input, so the port cells themselves are not tested.
                If rIn.X - rOut.X <= 2 OrElse fields.IsLineAvalaible(rOut + New Size(1, 0), rIn - New Size(1, 0)) Then
                    Return New PointF() {pointInput, pointOutput}
                End If
            End If
            If [in].IntersectsWith(out) = False Then
                '[case 1:] more then 24 gap toward left or right
                'left Zetium  Right animal
                If out.Right + Link.DoubleDistance <= [in].Left Then
                    ' Example: out.Right 100 and in.Left 130 satisfy 100 + 24 <= 130, so a Z route
                    ' is attempted.
                    Dim res() As PointF = New PointF(0) {}
                    res = Link.GetZPath(manager, fields, pointInput, pointOutput, [in], out, shapelist)
                    ' GetZPath signals failure with a single element. Omega is then tried, and it
                    ' fails in turn when the blocks do not overlap vertically.
                    If res.Length = 1 Then
                        Return Link.GetOmegaPath(fields, pointInput, pointOutput, [in], out, shapelist)
                    Else
                        Return res
                    End If

                ElseIf [in].Bottom <= out.Top OrElse out.Bottom <= [in].Top Then
                    Return Link.GetSPath(fields, pointInput, pointOutput, [in], out, shapelist)
                ElseIf [in].Right <= out.Left Then
                    Return Link.GetSHPath(fields, pointInput, pointOutput, [in], out, shapelist)
                Else
                    Return Link.GetUPath(fields, pointInput, pointOutput, [in], out, shapelist)
                End If
            Else
                ' An overlap with neither port inside the other block's inset falls through to the
                ' U route after the If.
                If Link.ArePortsOutside(pointInput, pointOutput, [in], out) Then
                    ' Point.Empty on its own is the no-route result.
                    Return New PointF() {Drawing.PointF.Empty}

                End If
            End If
            Return Link.GetUPath(fields, pointInput, pointOutput, [in], out, shapelist)
        End Function

        ''' <summary>
        ''' Route family labels produced by GetBasicPathType. None is returned when overlapping
        ''' blocks contain each other's ports.
        ''' </summary>
        Private Enum BasicPathType
            Direct
            Zetium
            Setium
            Shedium
            Uranium
            None
        End Enum

        ''' <summary>
        ''' Classifies like the GlobalManager GetBasicPath, but tests the straight case on grid
        ''' indices and does not check that the straight line is free; GetBasicIndexPath does that.
        ''' One boundary differs: out.Right + DoubleDistance exactly equal to in.Left gives Setium
        ''' here, while GetBasicPath would try Z.
        ''' </summary>
        Private Shared Function GetBasicPathType(ByRef [in] As Rectangle,
                                                 ByRef out As Rectangle,
                                                 ByRef pointInput As Point,
                                                 ByRef pointOutput As Point,
                                                 ByVal inputIndex As Point,
                                                 outputIndex As Point) As BasicPathType
            If Math.Abs(inputIndex.Y - outputIndex.Y) < 1 AndAlso inputIndex.X > outputIndex.X Then
                Return BasicPathType.Direct
            End If
            If [in].IntersectsWith(out) = False Then
                '[case 1:] more then 24 gap toward left or right
                'left Zetium  Right animal
                If out.Right + Link.DoubleDistance < [in].Left Then
                    Return BasicPathType.Zetium

                ElseIf out.Right + Link.DoubleDistance = [in].Left OrElse [in].Bottom <= out.Top OrElse out.Bottom <= [in].Top Then
                    Return BasicPathType.Setium
                ElseIf [in].Right <= out.Left Then
                    Return BasicPathType.Shedium
                Else
                    Return BasicPathType.Uranium
                End If
            Else
                ' For overlapping blocks the result is None when a port lies inside the other
                ' block's inset, and Uranium otherwise.
                If Link.ArePortsOutside(pointInput, pointOutput, [in], out) Then

                Else
                    Return BasicPathType.Uranium
                End If

            End If
            Return BasicPathType.None
        End Function

#Region "BasicIndexPath"
        ''' <summary>
        ''' Cell-index counterpart of GetBasicPath that returns grid points instead of pixels, with
        ''' fallbacks chained per family. Zetium tries Z, then Omega when the blocks overlap
        ''' vertically, then S. Setium tries S and falls back to U. Direct falls back to Omega when
        ''' the straight cells are blocked. None returns the one-element array holding Point.Empty.
        ''' </summary>
        Public Shared Function GetBasicIndexPath(ByVal manager As GlobalManager, ByRef fields As Edit.Links.Fields, ByRef pointInput As Point, ByRef pointOutput As Point, ByRef [in] As Rectangle, ByRef out As Rectangle, ByRef shapelist As ShapeCollection) As Point()
            Dim rOut As Point = fields.GetIndexPoint(pointOutput)
            Dim rIn As Point = fields.GetIndexPoint(pointInput)
            Dim result(0) As Point
            Select Case Link.GetBasicPathType([in], out, pointInput, pointOutput, rIn, rOut)
                Case BasicPathType.Direct
                    If rOut.X < rIn.X Then
                        ' The extra True argument is passed on to IsLineAvalaible. Columns within
                        ' two of each other need no check.
                        If Math.Abs(rOut.X - rIn.X) <= 2 OrElse fields.IsLineAvalaible(rIn - New Size(1, 0), rOut + New Size(1, 0), True) Then
                            Return New Point() {rIn, rOut}

                        End If

                        Return GetOmegaIndexPath(fields, rIn, rOut, [in], out, shapelist)
                    End If
                Case BasicPathType.Zetium
                    result = Link.GetZIndexPath(manager, fields, rIn, rOut, pointInput, pointOutput, [in], out, shapelist)
                    If result.Length = 1 Then
                        ' Omega needs the blocks to overlap vertically, matching the early exit in
                        ' GetOmegaPath.
                        If [in].Bottom >= out.Top AndAlso [in].Top <= out.Bottom Then
                            result = Link.GetOmegaIndexPath(fields, rIn, rOut, [in], out, shapelist)
                        End If

                    End If
                    If result.Length = 1 Then
                        result = Link.GetSIndexPath(fields, rIn, rOut, pointInput, pointOutput, [in], out, shapelist)

                    End If
                    Return result
                Case BasicPathType.Setium
                    result = Link.GetSIndexPath(fields, rIn, rOut, pointInput, pointOutput, [in], out, shapelist)

                Case BasicPathType.Shedium
                    Return Link.GetSHIndexPath(fields, rIn, rOut, pointInput, pointOutput, [in], out, shapelist)

                Case BasicPathType.Uranium
                    Return Link.GetUIndexPath(fields, rIn, rOut, pointInput, pointOutput, [in], out, shapelist)

                Case Else
                    Return result

            End Select

            ' Only the Setium case reaches this point. An S result of two or more points is kept;
            ' otherwise U is tried.
            If result.Length > 1 Then
                Return result
            End If

            Return Link.GetUIndexPath(fields, rIn, rOut, pointInput, pointOutput, [in], out, shapelist)


        End Function
#End Region 'BasicIndexPath
#End Region 'Basic Paths

#Region "Omega"

        ''' <summary>
        ''' Gets the omega path.
        ''' </summary>
        ''' <param name="fields">The fields.</param>
        ''' <param name="pointInput">The point input.</param>
        ''' <param name="pointOutput">The point output.</param>
        ''' <param name="in">The in.</param>
        ''' <param name="out">The out.</param>
        ''' <param name="shapelist">The shapelist.</param>
        ''' <returns></returns>
        Private Shared Function GetOmegaPath(ByRef fields As Edit.Links.Fields, ByRef pointInput As Point, ByRef pointOutput As Point, ByRef [in] As Rectangle, ByRef out As Rectangle, ByRef shapelist As ShapeCollection) As PointF()
            ' Builds a backward route in pixels through the space beside vertically overlapping
            ' blocks, and gives no route when they do not overlap. It measures how far the output
            ' row runs right toward the input and how far the input row runs left toward the
            ' output. If those reaches meet, one vertical leg at a free column gives four points.
            ' If not, a middle row is sought where two vertical legs and a horizontal join give
            ' six points. Any failure returns one empty point.
            If [in].Bottom < out.Top OrElse [in].Top > out.Bottom Then
                Return New PointF() {Drawing.PointF.Empty}
            End If
            Dim rOut As Point = fields.GetIndexPoint(pointOutput)
            Dim rIn As Point = fields.GetIndexPoint(pointInput)
            'Find the X axe max value of low path
            Dim status As Edit.Links.Fields.Availability = Edit.Links.Fields.Availability.Unoccupied
            Dim n As Integer
            Dim minIndexInput, minIndexOutput, maxIndexOutput, maxIndexInput As Integer
            If fields.GetMaxIndexHorizontal(rOut.Y, rOut.X + 1, rIn.X - 1, maxIndexOutput, status, n) = False OrElse _
               fields.GetMaxIndexHorizontal(rIn.Y, rIn.X - 1, rOut.X + 1, minIndexInput, status, n) = False Then
                Return New PointF() {Drawing.PointF.Empty}
            End If
            ' Midpoint of the two reaches; GetIndexArray orders the candidate columns starting
            ' from here.
            Dim middleIndex As Integer = (minIndexInput + maxIndexOutput) \ 2
            ' The reaches overlap, so a column in the shared band can carry the single vertical
            ' leg if the span between the two port rows is free there.
            If minIndexInput <= maxIndexOutput Then
                'LADSE
                'we serach first by the midle
                Dim indexs As Integer() = GetIndexArray(minIndexInput, maxIndexOutput, middleIndex)
                Dim sign As Integer = CInt(IIf(rOut.Y <= rIn.Y, 1, -1))
                For Each xIndex As Integer In indexs
                    If fields.IsVerticalAvailable(xIndex, rOut.Y, rIn.Y) Then
                        ' The column index is converted back to pixels; the horizontal legs keep
                        ' the exact port Y values.
                        middleIndex = fields.GetValueByIndexWidth(xIndex)
                        Return New PointF() {pointInput, New PointF(middleIndex, pointInput.Y), New PointF(middleIndex, pointOutput.Y), pointOutput}
                    End If
                Next
                Return New PointF() {Drawing.PointF.Empty}
            Else
                'DAHALBA
                Dim minIndex As Integer = System.Math.Min(rIn.Y, rOut.Y)
                Dim maxIndex As Integer = System.Math.Max(rIn.Y, rOut.Y)
                Dim middle As Integer = (rIn.Y + rOut.Y) \ 2
                Dim indexHeights As Integer() = GetIndexArray(minIndex, maxIndex, middle, 20)

                For Each yIndex As Integer In indexHeights
                    Dim slopeOutput As Integer = CInt(IIf(yIndex >= rOut.Y, 1, -1))
                    Dim slopeInput As Integer = CInt(IIf(yIndex >= rIn.Y, 1, -1))
                    ' A candidate row is accepted only when its runs from the middle column, as
                    ' GetMaxIndexHorizontal reports them, satisfy both comparisons with the
                    ' reaches found on the port rows.
                    Dim MaxOut, MaxIn As Integer
                    'start left slope
                    If fields.GetMaxIndexHorizontal(yIndex, middleIndex, rOut.X + 1, maxIndexInput, status, n) = True AndAlso maxIndexInput <= maxIndexOutput Then
                        If fields.GetMaxIndexHorizontal(yIndex, middleIndex, rIn.X - 1, minIndexOutput, status, n) = True AndAlso minIndexOutput >= minIndexInput Then
                            'start right slope
                            MaxOut = -1
                            ' Scans from the output row's reach back toward the candidate row's
                            ' reach for the first column with a free vertical from the output row
                            ' to the candidate row. MaxOut stays -1 if there is none.
                            For i As Integer = maxIndexOutput To maxIndexInput Step -1
                                If fields.IsVerticalAvailable(i, rOut.Y, yIndex) Then
                                    MaxOut = i
                                    Exit For
                                End If
                            Next

                            'start loock for a possible path
                            If MaxOut >= 0 Then
                                MaxIn = -1
                                For i As Integer = minIndexInput To minIndexOutput
                                    ' MaxIn is -1 on entry, so the first column with a free
                                    ' vertical from the input row is taken and the six-point route
                                    ' is returned at once.
                                    If fields.IsVerticalAvailable(i, rIn.Y, yIndex) AndAlso MaxIn <= MaxOut Then
                                        MaxIn = fields.GetValueByIndexWidth(i)
                                        MaxOut = fields.GetValueByIndexWidth(MaxOut)
                                        ' yIndex is reused to hold the pixel Y; the method returns
                                        ' straight after, so the loop does not read it again.
                                        yIndex = fields.GetValueByIndexHeight(yIndex)
                                        Return New PointF() {pointInput, _
                                                             New PointF(MaxIn, pointInput.Y), _
                                                             New PointF(MaxIn, yIndex), _
                                                             New PointF(MaxOut, yIndex), _
                                                             New PointF(MaxOut, pointOutput.Y), _
                                                             pointOutput}
                                    End If
                                Next
                            End If
                        End If

                        'end if for the autorisation
                    End If
                Next
                Return New PointF() {Drawing.PointF.Empty}

            End If
        End Function

        ''' <summary>
        ''' Cell-index version of GetOmegaPath that returns grid points and passes True as the extra
        ''' flag to each GetMaxIndexHorizontal call. It skips GetOmegaPath's vertical-overlap test.
        ''' GetBasicIndexPath applies that test before its Zetium fallback, but its Direct fallback
        ''' calls this method without it.
        ''' </summary>
        Private Shared Function GetOmegaIndexPath(ByRef fields As Edit.Links.Fields, ByRef inputIndex As Point, ByRef outputIndex As Point, ByRef [in] As Rectangle, ByRef out As Rectangle, ByRef shapelist As ShapeCollection) As Point()

            'Find the X axe max value of low path
            Dim status As Edit.Links.Fields.Availability = Edit.Links.Fields.Availability.Unoccupied
            Dim n As Integer
            Dim minIndexInput, minIndexOutput, maxIndexOutput, maxIndexInput As Integer
            If fields.GetMaxIndexHorizontal(outputIndex.Y, outputIndex.X + 1, _
                                            inputIndex.X - 1, maxIndexOutput, status, n, True) = False _
                                        OrElse
                                              fields.GetMaxIndexHorizontal(inputIndex.Y, inputIndex.X - 1, _
                                                                           outputIndex.X + 1, minIndexInput, status, n, True) = False Then
                Return New Point() {Point.Empty}
            End If

            Dim middleIndex As Integer = (minIndexInput + maxIndexOutput) \ 2
            If minIndexInput <= maxIndexOutput Then
                'LADSE
                'we serach first by the midle
                Dim indexs As Integer() = GetIndexArray(minIndexInput, maxIndexOutput, middleIndex)
                Dim sign As Integer = CInt(IIf(outputIndex.Y <= inputIndex.Y, 1, -1))
                For Each xIndex As Integer In indexs
                    If fields.IsVerticalAvailable(xIndex, outputIndex.Y, inputIndex.Y) Then
                        Return New Point() {inputIndex, New Point(xIndex, inputIndex.Y), New Point(xIndex, outputIndex.Y), outputIndex}
                    End If
                Next
                Return New Point() {Point.Empty}
            Else
                'DAHALBA
                Dim minIndex As Integer = System.Math.Min(inputIndex.Y, outputIndex.Y)
                Dim maxIndex As Integer = System.Math.Max(inputIndex.Y, outputIndex.Y)
                Dim middle As Integer = (inputIndex.Y + outputIndex.Y) \ 2
                Dim indexHeights As Integer() = GetIndexArray(minIndex, maxIndex, middle, 20)

                For Each yIndex As Integer In indexHeights
                    Dim slopeOutput As Integer = CInt(IIf(yIndex >= outputIndex.Y, 1, -1))
                    Dim slopeInput As Integer = CInt(IIf(yIndex >= inputIndex.Y, 1, -1))
                    Dim MaxOut, MaxIn As Integer
                    'start left slope
                    If fields.GetMaxIndexHorizontal(yIndex, middleIndex, outputIndex.X + 1, maxIndexInput, status, n, True) = True _
                        AndAlso maxIndexInput <= maxIndexOutput Then

                        If fields.GetMaxIndexHorizontal(yIndex, middleIndex, inputIndex.X - 1, minIndexOutput, status, n, True) = True _
                            AndAlso minIndexOutput >= minIndexInput Then

                            'start right slope
                            MaxOut = -1
                            For i As Integer = maxIndexOutput To maxIndexInput Step -1
                                If fields.IsVerticalAvailable(i, outputIndex.Y, yIndex) Then
                                    MaxOut = i
                                    Exit For
                                End If
                            Next

                            'start loock for a possible path
                            If MaxOut >= 0 Then
                                MaxIn = -1
                                For i As Integer = minIndexInput To minIndexOutput
                                    If fields.IsVerticalAvailable(i, inputIndex.Y, yIndex) AndAlso MaxIn <= MaxOut Then
                                        MaxIn = i
                                        Return New Point() {inputIndex, _
                                                        New Point(MaxIn, inputIndex.Y), _
                                                        New Point(MaxIn, yIndex), _
                                                        New Point(MaxOut, yIndex), _
                                                        New Point(MaxOut, outputIndex.Y), _
                                                        outputIndex}
                                    End If
                                Next
                            End If
                        End If

                        'end if for the autorisation
                    End If
                Next
                Return New Point() {Point.Empty}
            End If
        End Function


#End Region 'Omega

        ''' <summary>
        ''' Determines whether [is endpoints outside] [the specified rect input].
        ''' </summary>
        ''' <param name="pointInput">The point input.</param>
        ''' <param name="pointOutput">The point output.</param>
        ''' <param name="in">The in.</param>
        ''' <param name="out">The out.</param>
        ''' <returns></returns>
        Private Shared Function ArePortsOutside(ByRef pointInput As Point, ByRef pointOutput As Point, ByRef [in] As Rectangle, ByRef out As Rectangle) As Boolean
            ' Despite its name, returns True when a port lies inside the other block's inset
            ' rectangle, which callers treat as no possible route. The input rectangle is inset 1
            ' pixel on the left and 13 on the right; the output one 13 on the left and 1 on the
            ' right. Both are inset 11 at the top and bottom. For in = (100, 50, 80, 60) the inset
            ' is (101, 61, 66, 38).
            Dim recIn As New Rectangle([in].Left + 1, [in].Top + LinkDistance - 1, [in].Width - 2 - LinkDistance, [in].Height - DoubleDistance + 2)
            Dim recOut As New Rectangle([out].Left + LinkDistance + 1, [out].Top + LinkDistance - 1, [out].Width - LinkDistance - 2, [out].Height - DoubleDistance + 2)
            Dim res As Boolean
            If recIn.Contains(pointOutput) OrElse recOut.Contains(pointInput) Then
                'Now we know there is a touchFault
                res = True

            Else
                res = False

            End If
            Return res
        End Function

#Region "U path"
        ''' <summary>
        ''' Chooses between a detour above both blocks and one below them. The top cost is each
        ''' port's distance up to its block's top plus the difference between the two tops; the
        ''' bottom cost is the same measure downward. The top route is tried when its cost is lower
        ''' or equal, and the bottom route is used if it fails. Example: input Y 80 in a block
        ''' spanning 50–150 and output Y 70 in 60–120 give top 30 + 10 + 10 = 50 and bottom 70 + 50
        ''' + 30 = 150.
        ''' </summary>
        Private Shared Function GetUPath(ByVal fields As Edit.Links.Fields, ByVal pointInput As Point, ByVal pointOutput As Point, ByVal [in] As Rectangle, ByVal out As Rectangle, ByVal shapeList As ShapeCollection) As PointF()
            'determines wether we going Top or Bottom
            Dim valueTop As Integer = pointInput.Y - [in].Top + pointOutput.Y - out.Top + Math.Abs(out.Top - [in].Top)
            Dim valueBottom As Integer = [in].Bottom - pointInput.Y + out.Bottom - pointOutput.Y + Math.Abs(out.Bottom - [in].Bottom)
            If valueTop <= valueBottom Then
                Dim result() As PointF = Link.GetTopTopPathGeneral(fields, pointInput, pointOutput, [in], out, shapeList)
                If result Is Nothing = False AndAlso result.Length > 1 Then
                    Return result
                End If
            End If
            Return Link.GetBottomBottomPathGeneral(fields, pointInput, pointOutput, [in], out, shapeList)


        End Function

        ''' <summary>
        ''' Same cost choice as GetUPath on pixel geometry, but it returns grid points from the
        ''' index-path builders.
        ''' </summary>
        Private Shared Function GetUIndexPath(ByVal fields As Edit.Links.Fields, ByRef inputIndex As Point, ByRef outputIndex As Point, ByRef pointInput As Point, ByRef pointOutput As Point, ByVal [in] As Rectangle, ByVal out As Rectangle, ByVal shapeList As ShapeCollection) As Point()
            'determines wether we going Top or Bottom
            Dim valueTop As Integer = pointInput.Y - [in].Top + pointOutput.Y - out.Top + Math.Abs(out.Top - [in].Top)
            Dim valueBottom As Integer = [in].Bottom - pointInput.Y + out.Bottom - pointOutput.Y + Math.Abs(out.Bottom - [in].Bottom)
            If valueTop <= valueBottom Then
                Dim result() As Point = Link.GetTopTopIndexPathGeneral(fields, inputIndex, outputIndex, pointInput, pointOutput, [in], out, shapeList)
                If result Is Nothing = False AndAlso result.Length > 1 Then
                    Return result
                End If
            End If
            Return Link.GetBottomBottomIndexPathGeneral(fields, inputIndex, outputIndex, pointInput, pointOutput, [in], out, shapeList)
        End Function

#Region "From Top to Top"

#Region "General"
        ''' <summary>
        ''' Pixel wrapper: converts both ports to cells, runs the index search, and converts the
        ''' cells back with GetValuePath. It then overwrites the end X values with the exact port X
        ''' values. On failure the single element receives both assignments and ends with the output
        ''' X; callers only look at the length.
        ''' </summary>
        Private Shared Function GetTopTopPathGeneral(ByVal fields As Edit.Links.Fields, ByRef pointInput As Point, ByRef pointOutput As Point, ByVal input As Rectangle, ByVal output As Rectangle, ByVal shapeList As ShapeCollection) As PointF()
            Dim rOut As Point = fields.GetIndexPoint(pointOutput)
            Dim rIn As Point = fields.GetIndexPoint(pointInput)
            Dim result() As PointF = fields.GetValuePath(Link.GetTopTopIndexPathGeneral(fields, rIn, rOut, pointInput, pointOutput, input, output, shapeList))
            result(0).X = pointInput.X
            result(result.Length - 1).X = pointOutput.X
            Return result
        End Function

        ''' <summary>
        ''' Searches for a six-point route that leaves the input leftward, climbs to a row above
        ''' both blocks, crosses, and drops to the output row. minHIndex and maxHIndex keep the
        ''' vertical legs outside the blocks, and both port rows must first reach past those bounds
        ''' within Deep extra cells. Candidate rows run from GetVMinValue(base - Deep) to the base
        ''' row. Columns that fail narrow the two column windows, and the narrowing carries over to
        ''' later rows.
        ''' </summary>
        Private Shared Function GetTopTopIndexPathGeneral(ByVal fields As Edit.Links.Fields, ByRef inputIndex As Point, ByRef outputIndex As Point, _
                                                          ByRef pointInput As Point, ByRef pointOutput As Point,
                                                          ByVal input As Rectangle, ByVal output As Rectangle, ByVal shapeList As ShapeCollection) As Point()
            Dim vertBaseTopIndex As Integer = fields.GetIndexByValueHeight(Math.Min(input.Top, output.Top)) - 1
            ' Left bound: 24 pixels left of the input block, or 12 left of the output block when
            ' that is further left and the output top is above the input port.
            Dim minHIndex As Integer = fields.GetIndexByValueWidth(IIf(output.Top < pointInput.Y, Math.Min(input.Left - Link.DoubleDistance, output.Left - LinkDistance), input.Left - Link.DoubleDistance))
            ' Right bound: 12 pixels right of the output block, or the input block's right edge
            ' when that is larger and the input top is above the output port.
            Dim maxHIndex As Integer = fields.GetIndexByValueWidth(IIf(input.Top < pointOutput.Y, Math.Max(input.Right, output.Right + LinkDistance), output.Right + LinkDistance))
            Dim status As Edit.Links.Fields.Availability = Edit.Links.Fields.Availability.Unoccupied
            Dim maxIndexHLimit, minIndexHLimit, maxIndexVLimit, maxIndexOutput, minIndexInput, maxIndexOutputLimit As Integer
            ' Early exit when the output row cannot run right at least to maxHIndex, or the input
            ' row cannot run left at least to minHIndex.
            If fields.GetMaxIndexHorizontal(outputIndex.Y, outputIndex.X + 1, _
                                            fields.GetHMaxValue(maxHIndex + Link.Deep), maxIndexHLimit, _
                                            status, maxIndexOutput) = False OrElse _
                                        maxIndexHLimit < maxHIndex OrElse _
                                              fields.GetMaxIndexHorizontal(inputIndex.Y, inputIndex.X - 1, _
                                                                           fields.GetHMinValue(minHIndex - Link.Deep), minIndexHLimit, status, maxIndexOutput) = False _
                                            OrElse minIndexHLimit > minHIndex Then
                Return New Point() {Point.Empty}
            End If
            ' Candidate rows are ordered by GetIndexArray with a start hint one past the base row.
            Dim indexListVertical As Integer() = GetIndexArray(fields.GetVMinValue(vertBaseTopIndex - Link.Deep), vertBaseTopIndex, vertBaseTopIndex + 1)
            ' The input-side column window starts at the left bound and moves only leftward as
            ' columns fail. The output-side window starts at the right bound and moves only
            ' rightward.
            Dim maxHVertOutput As Integer = minHIndex
            Dim minHVertOutput As Integer = maxHIndex
            For Each index As Integer In indexListVertical

                status = Edit.Links.Fields.Availability.Unoccupied
                ' status is reset per row, so its Unoccupied bit reflects this row's run from
                ' maxHIndex back toward the input-side limit.
                If fields.GetMaxIndexHorizontal(index, maxHIndex, minIndexHLimit, maxIndexVLimit, status, minIndexInput) = True AndAlso maxIndexVLimit <= maxHVertOutput Then
                    Dim pVertEnd As New Point(0, -1)
                    For i As Integer = maxHVertOutput To maxIndexVLimit Step -1
                        ' Walks columns leftward. Occupied moves the bound past the blocked
                        ' column. ContourOccupied is accepted only when the row run carried the
                        ' Unoccupied bit. Any other state is accepted.
                        Select Case fields.GetVerticalAvailability(i, index, inputIndex.Y)
                            Case Edit.Links.Fields.Availability.Occupied
                                maxHVertOutput = i - 1
                            Case Edit.Links.Fields.Availability.ContourOccupied
                                If (status And Edit.Links.Fields.Availability.Unoccupied) > 0 Then
                                    pVertEnd.Y = index
                                    pVertEnd.X = i
                                    Exit For
                                Else
                                    maxHVertOutput = i - 1
                                End If
                            Case Else
                                pVertEnd.Y = index
                                pVertEnd.X = i
                                Exit For

                        End Select
                    Next
                    'end for
                    If maxHVertOutput < minIndexHLimit Then
                        ' No column is left on the input side, so no later row can succeed.
                        Exit For
                    End If
                    If pVertEnd.Y >= 0 Then
                        'pvertEnd is availlable
                        status = Edit.Links.Fields.Availability.Unoccupied
                        ' Second leg: the same row must run right from maxHIndex far enough to
                        ' reach minHVertOutput.
                        If fields.GetMaxIndexHorizontal(index, maxHIndex, maxIndexHLimit, maxIndexOutputLimit, status, minIndexInput) = True AndAlso maxIndexOutputLimit >= minHVertOutput Then
                            Dim pHorizontToInput As New Point
                            For i As Integer = minHVertOutput To maxIndexOutputLimit
                                ' Walks columns rightward looking for a vertical from the row to
                                ' the output row. A free column, or a contour column with the
                                ' Unoccupied bit set, completes the route.
                                Select Case fields.GetVerticalAvailability(i, index, outputIndex.Y)
                                    Case Edit.Links.Fields.Availability.Unoccupied
                                        pHorizontToInput.Y = pVertEnd.Y
                                        pHorizontToInput.X = i
                                        Return New Point() {inputIndex, _
                                                            New Point(pVertEnd.X, inputIndex.Y), _
                                                            pVertEnd, _
                                                            pHorizontToInput, _
                                                            New Point(pHorizontToInput.X, outputIndex.Y), _
                                                            outputIndex}


                                    Case Edit.Links.Fields.Availability.Occupied
                                        minHVertOutput = i + 1
                                    Case Edit.Links.Fields.Availability.ContourOccupied
                                        If (status And Edit.Links.Fields.Availability.Unoccupied) > 0 Then
                                            pHorizontToInput.Y = pVertEnd.Y
                                            pHorizontToInput.X = i
                                            Return New Point() {inputIndex, _
                                                            New Point(pVertEnd.X, inputIndex.Y), _
                                                            pVertEnd, _
                                                            pHorizontToInput, _
                                                            New Point(pHorizontToInput.X, outputIndex.Y), _
                                                            outputIndex}

                                        Else
                                            minHVertOutput = i + 1
                                        End If

                                End Select
                            Next
                            ' The output-side window is empty, which ends the row search.
                            If minHVertOutput > maxIndexHLimit Then
                                Exit For

                            End If
                        End If
                    End If
                End If

            Next

            ' No row produced both legs.
            Return New Point() {Point.Empty}
        End Function
#End Region 'General

#Region "In Out"
        ''' <summary>
        ''' Pixel wrapper around GetBottomBottomIndexPathGeneral that overwrites the end X values
        ''' with the exact port X values.
        ''' </summary>
        Private Shared Function GetBottomBottomPathGeneral(ByVal fields As Edit.Links.Fields, ByVal pointInput As Point, ByVal pointOutput As Point, ByVal input As Rectangle, ByVal output As Rectangle, ByVal shapeList As ShapeCollection) As PointF()
            Dim rOut As Point = fields.GetIndexPoint(pointOutput)
            Dim rIn As Point = fields.GetIndexPoint(pointInput)
            Dim result() As PointF = fields.GetValuePath(Link.GetBottomBottomIndexPathGeneral(fields, rIn, rOut, pointInput, pointOutput, input, output, shapeList))
            result(0).X = pointInput.X
            result(result.Length - 1).X = pointOutput.X
            Return result
        End Function


        ''' <summary>
        ''' Mirror of the top-top search below both blocks; rows start at the lower bottom edge and
        ''' run up to Deep rows downward. Two details differ from the top variant: the right bound
        ''' uses the block edges without the extra LinkDistance, and the output-side column scan
        ''' starts one past minHVertOutput.
        ''' </summary>
        Private Shared Function GetBottomBottomIndexPathGeneral(ByVal fields As Edit.Links.Fields, ByRef inputIndex As Point, ByRef outputIndex As Point, _
                                                                ByRef pointInput As Point, ByRef pointOutput As Point,
                                                                ByRef input As Rectangle, ByRef output As Rectangle, ByVal shapeList As ShapeCollection) As Point()
            ' Row index of the lower of the two bottoms; unlike the top variant, no row is
            ' subtracted.
            Dim vertBaseIndex As Integer = fields.GetIndexByValueHeight(Math.Max(input.Bottom, output.Bottom))
            Dim minHIndex As Integer = fields.GetIndexByValueWidth(IIf(output.Bottom > pointInput.Y, Math.Min(input.Left - Link.DoubleDistance, output.Left - LinkDistance), input.Left - Link.DoubleDistance))
            Dim maxHIndex As Integer = fields.GetIndexByValueWidth(IIf(input.Bottom > pointOutput.Y, Math.Max(input.Right, output.Right), output.Right))
            Dim status As Edit.Links.Fields.Availability = Edit.Links.Fields.Availability.Unoccupied
            Dim maxIndexHLimit, minIndexHLimit, maxIndexVLimit, maxIndexOutputLimit As Integer
            Dim maxIndexOutput As Integer
            If fields.GetMaxIndexHorizontal(outputIndex.Y, outputIndex.X + 1, _
                                           fields.GetHMaxValue(maxHIndex + Link.Deep), maxIndexHLimit, status, maxIndexOutput) = False OrElse _
                                       maxIndexHLimit < maxHIndex OrElse _
                                             fields.GetMaxIndexHorizontal(inputIndex.Y, inputIndex.X - 1, _
                                                                          fields.GetHMinValue(minHIndex - Link.Deep), minIndexHLimit, status, maxIndexOutput) = False OrElse _
                                           minIndexHLimit > minHIndex Then
                Return New Point() {Point.Empty}
            End If

            ' Candidate rows run from the base row downward, and the order starts at the base row
            ' itself.
            Dim indexListVertical As Integer() = GetIndexArray(vertBaseIndex, fields.GetVMaxValue(vertBaseIndex + Link.Deep), vertBaseIndex)
            Dim maxHVertOutput As Integer = minHIndex
            Dim minHVertOutput As Integer = maxHIndex
            For Each index As Integer In indexListVertical

                status = Edit.Links.Fields.Availability.Unoccupied
                ' Same per-row probe as in the top variant; status is reset so its Unoccupied bit
                ' belongs to this row.
                If fields.GetMaxIndexHorizontal(index, maxHIndex, minIndexHLimit, maxIndexVLimit, status, maxIndexOutput) = True AndAlso maxIndexVLimit <= maxHVertOutput Then
                    Dim pVertEnd As New Point(0, -1)
                    For i As Integer = maxHVertOutput To maxIndexVLimit Step -1
                        Select Case fields.GetVerticalAvailability(i, index, inputIndex.Y)
                            Case Edit.Links.Fields.Availability.ContourOccupied
                                If (status And Edit.Links.Fields.Availability.Unoccupied) > 0 Then
                                    pVertEnd.Y = index
                                    pVertEnd.X = i
                                    Exit For
                                Else
                                    maxHVertOutput = i - 1
                                End If
                            Case Edit.Links.Fields.Availability.Occupied
                                maxHVertOutput = i - 1
                            Case Else
                                pVertEnd.Y = index
                                pVertEnd.X = i
                                Exit For
                        End Select
                    Next
                    'end for
                    If maxHVertOutput < minIndexHLimit Then
                        Exit For
                    End If
                    If pVertEnd.Y >= 0 Then
                        'pvertEnd is availlable
                        status = Edit.Links.Fields.Availability.Unoccupied
                        If fields.GetMaxIndexHorizontal(index, maxHIndex, _
                                                        maxIndexHLimit, maxIndexOutputLimit, _
                                                        status, maxIndexOutput) = True AndAlso maxIndexOutputLimit >= minHVertOutput Then
                            Dim pHorizontToInput As New Point
                            ' Starts one column past minHVertOutput, unlike the top variant.
                            For i As Integer = minHVertOutput + 1 To maxIndexOutputLimit
                                Select Case fields.GetVerticalAvailability(i, index, outputIndex.Y)
                                    Case Edit.Links.Fields.Availability.ContourOccupied
                                        If (status And Edit.Links.Fields.Availability.Unoccupied) > 0 Then
                                            pHorizontToInput.Y = pVertEnd.Y
                                            pHorizontToInput.X = i
                                            Return New Point() {inputIndex, _
                                                        New Point(pVertEnd.X, inputIndex.Y), _
                                                        pVertEnd, _
                                                        pHorizontToInput, _
                                                        New Point(pHorizontToInput.X, outputIndex.Y), _
                                                        outputIndex}

                                        Else
                                            minHVertOutput = i + 1
                                        End If
                                    Case Edit.Links.Fields.Availability.Occupied
                                        minHVertOutput = i + 1
                                    Case Else

                                        pHorizontToInput.Y = pVertEnd.Y
                                        pHorizontToInput.X = i
                                        Return New Point() {inputIndex, _
                                                        New Point(pVertEnd.X, inputIndex.Y), _
                                                        pVertEnd, _
                                                        pHorizontToInput, _
                                                        New Point(pHorizontToInput.X, outputIndex.Y), _
                                                        outputIndex}


                                End Select
                            Next
                            If minHVertOutput > maxIndexHLimit Then
                                Exit For

                            End If
                        End If

                    End If
                End If

            Next

            Return New Point() {Point.Empty}
        End Function
        ''' <summary>
        ''' Pixel wrapper around GetBottomTopIndexPath that overwrites the end X values with the
        ''' exact port X values.
        ''' </summary>
        Private Shared Function GetBottomTopPath(ByVal fields As Edit.Links.Fields, ByVal pointInput As Point, ByVal pointOutput As Point, ByVal rectInput As Rectangle, ByVal rectOutput As Rectangle, ByVal shapeList As ShapeCollection) As PointF()
            Dim rOut As Point = fields.GetIndexPoint(pointOutput)
            Dim rIn As Point = fields.GetIndexPoint(pointInput)
            Dim result() As PointF = fields.GetValuePath(Link.GetBottomTopIndexPath(fields, rIn, rOut, rectInput, rectOutput, shapeList))

            result(0).X = pointInput.X
            result(result.Length - 1).X = pointOutput.X
            Return result
        End Function
        ''' <summary>
        ''' Searches for an eight-point route that runs below the input block, climbs at a column
        ''' between the blocks, passes above the output block and drops to the output row. Candidate
        ''' columns lie between the input block's right edge and the output block's left edge, tried
        ''' from their middle. For each column it finds the output side first, then the input side.
        ''' Failures move minOutHInput or maxOutHOutput past the tested columns so later candidates
        ''' skip them.
        ''' </summary>
        Private Shared Function GetBottomTopIndexPath(ByVal fields As Edit.Links.Fields, ByVal inputIndex As Point, ByVal outputIndex As Point, ByVal rectInput As Rectangle, ByVal rectOutput As Rectangle, ByVal shapeList As ShapeCollection) As Point()
            Dim status As Edit.Links.Fields.Availability = Edit.Links.Fields.Availability.Unoccupied
            Dim statusLimit As Edit.Links.Fields.Availability = Edit.Links.Fields.Availability.Unoccupied

            Dim maxHLimit, minHLimit As Integer
            Dim maxHInput As Integer
            Dim maxVertOutput, pVertStart As Integer
            Dim maxOutHVert, minHVert, maxInHVert, maxHVert As Integer
            Dim pHorizontOutput, pVertInput As Point

            ' Both port rows must be able to leave their port cell within Deep cells. statusLimit
            ' records the state from these two probes and is read later, together with status, to
            ' choose between GetFirstAvailableVertical and its Luxe variant.
            If fields.GetMaxIndexHorizontal(outputIndex.Y, outputIndex.X + 1, fields.GetHMaxValue(outputIndex.X + Link.Deep), maxHLimit, statusLimit, maxHInput) = False OrElse _
                fields.GetMaxIndexHorizontal(inputIndex.Y, inputIndex.X - 1, fields.GetHMinValue(inputIndex.X - Link.Deep), minHLimit, statusLimit, maxHInput) = False Then
                Return New Point() {Point.Empty}
            End If

            Dim maxVOutput As Integer = fields.GetIndexByValueHeight(rectOutput.Top) - 1
            Dim minVInput As Integer = fields.GetIndexByValueHeight(rectInput.Bottom)
            Dim minHIndex As Integer = fields.GetIndexByValueWidth(rectOutput.Left)
            Dim maxHIndex As Integer = fields.GetIndexByValueWidth(rectInput.Right)
            Dim indexListVValue As Integer() = GetIndexArray(maxHIndex, minHIndex, maxHIndex + (minHIndex - maxHIndex) \ 2)
            ' Upper limit for the input-side drop column: two cells left of the input port.
            Dim maxOutHOutput As Integer = inputIndex.X - 2
            ' Lower limit for the output-side drop column: one cell right of the output port.
            Dim minOutHInput As Integer = outputIndex.X + 1
            For Each index As Integer In indexListVValue
                status = Edit.Links.Fields.Availability.Unoccupied

                'We repair the height value of the output shape
                'REZRED
                If fields.GetMaxIndexVertical(index, minVInput, fields.GetVMinValue(maxVOutput - Link.Deep), maxVertOutput, status) = True AndAlso maxVertOutput <= maxVOutput Then
                    Dim pVertEnd As New Point(0, -1)
                    For i As Integer = maxVOutput To maxVertOutput Step -1

                        ' For each row from just above the output block upward, the run from this
                        ' column toward the output side must reach at least minOutHInput.
                        If fields.GetMaxIndexHorizontal(i, index, maxHLimit, maxOutHVert, status, maxHInput) = True AndAlso maxOutHVert >= minOutHInput Then
                            ' If this row or the port rows reported the Unoccupied bit,
                            ' GetFirstAvailableVertical is used; otherwise the Luxe variant is
                            ' used.
                            If (status And Edit.Links.Fields.Availability.Unoccupied) > 0 OrElse (statusLimit And Edit.Links.Fields.Availability.Unoccupied) > 0 Then

                                If fields.GetFirstAvailableVertical(GetIndexArray(minOutHInput, maxOutHVert, minOutHInput - 1), _
                                                                           i, outputIndex.Y, minHVert) = False Then
                                    ' No column up to this row's reach can drop to the output row,
                                    ' so the next row starts beyond them.
                                    minOutHInput = maxOutHVert + 1
                                    Continue For
                                End If
                            Else
                                'NEED REVOLUTION
                                If fields.GetFirstAvailableVerticalLuxe(GetIndexArray(minOutHInput, maxOutHVert, minOutHInput - 1), _
                                                                           i, outputIndex.Y, minHVert) = False Then
                                    minOutHInput = maxOutHVert + 1
                                    Continue For
                                End If
                            End If

                            pVertEnd.Y = i
                            pVertEnd.X = minHVert
                            ' Later columns start their search from the drop column already found.
                            minOutHInput = minHVert
                            Exit For
                        End If

                    Next
                    'end for
                    If minOutHInput > maxHLimit Then
                        ' No output-side columns remain for any column candidate.
                        Exit For
                    End If

                    If pVertEnd.Y >= 0 Then
                        'pvertEnd is availlable
                        status = Edit.Links.Fields.Availability.Unoccupied
                        ' How far this column reaches downward below the input block bounds the
                        ' rows tried for the input-side leg.
                        If fields.GetMaxIndexVertical(index, minVInput, fields.GetVMaxValue(minVInput + Link.Deep), pVertStart, status) = True Then
                            'vertstart is availlable we going to torchon to the left
                            For i As Integer = minVInput To pVertStart
                                If fields.GetMaxIndexHorizontal(i, index, minHLimit, maxInHVert, status, maxHInput) = True AndAlso maxInHVert <= maxOutHOutput Then
                                    If (status And Edit.Links.Fields.Availability.Unoccupied) > 0 OrElse (statusLimit And Edit.Links.Fields.Availability.Unoccupied) > 0 Then

                                        If fields.GetFirstAvailableVertical(GetIndexArray(maxInHVert, maxOutHOutput, maxOutHOutput + 1), _
                                                                                   i, inputIndex.Y, maxHVert) = False Then
                                            maxOutHOutput = maxInHVert - 1
                                            Continue For
                                        End If
                                    Else
                                        'NEED REVOLUTION
                                        If fields.GetFirstAvailableVerticalLuxe(GetIndexArray(maxInHVert, maxOutHOutput, maxOutHOutput + 1), _
                                                                                   i, inputIndex.Y, maxHVert) = False Then
                                            maxOutHOutput = maxInHVert - 1
                                            Continue For
                                        End If
                                    End If
                                    'all point are available

                                    pHorizontOutput.Y = pVertEnd.Y
                                    pHorizontOutput.X = pVertEnd.X

                                    pVertInput.Y = i
                                    pVertInput.X = maxHVert
                                    Dim index2 As Integer = index

                                    ' Route order: input, its drop column on the input row, the
                                    ' low row, across to the climbing column, up to the high row,
                                    ' across to the output drop column, down to the output row,
                                    ' output.
                                    Return New Point() {inputIndex, _
                                                        New Point(pVertInput.X, inputIndex.Y), _
                                                        pVertInput, _
                                                        New Point(index2, pVertInput.Y), _
                                                        New Point(index2, pHorizontOutput.Y), _
                                                        pHorizontOutput, _
                                                        New Point(pHorizontOutput.X, outputIndex.Y), _
                                                        outputIndex}

                                End If
                            Next
                            If maxOutHOutput < minHLimit Then
                                ' The input-side window is empty, so the column search ends.
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next
            Return New Point() {Point.Empty}
        End Function

#End Region 'In Out

        Private Shared Function GetTopBottomPath(ByVal fields As Edit.Links.Fields, ByVal pointInput As Point, ByVal pointOutput As Point, ByVal rectInput As Rectangle, ByVal rectOutput As Rectangle, ByVal shapeList As ShapeCollection) As PointF()
            Dim rOut As Point = fields.GetIndexPoint(pointOutput)
            Dim rIn As Point = fields.GetIndexPoint(pointInput)
            Dim result() As PointF = fields.GetValuePath(Link.GetTopBottomIndexPath(fields, rIn, rOut, rectInput, rectOutput, shapeList))

            result(0).X = pointInput.X
            result(result.Length - 1).X = pointOutput.X
            Return result
        End Function
        ''' <summary>
        ''' Mirror of GetBottomTopIndexPath for the other vertical arrangement: it climbs above the
        ''' input block, crosses at a column between the blocks, and drops below the output block
        ''' before reaching the output row. The intermediate point names are reused with swapped
        ''' roles, so pHorizontOutput belongs to the input side and pVertInput to the output side.
        ''' </summary>
        Private Shared Function GetTopBottomIndexPath(ByVal fields As Edit.Links.Fields, ByVal inputIndex As Point, ByVal outputIndex As Point, ByVal rectInput As Rectangle, ByVal rectOutput As Rectangle, ByVal shapeList As ShapeCollection) As Point()
            Dim status As Edit.Links.Fields.Availability = Edit.Links.Fields.Availability.Unoccupied
            Dim statusLimit As Edit.Links.Fields.Availability = Edit.Links.Fields.Availability.Unoccupied

            Dim maxHLimit, minHLimit As Integer
            Dim maxHInput As Integer
            Dim maxVertOutput, pVertStart As Integer
            Dim maxOutHVert, minHVert, maxInHVert, maxHVert As Integer
            Dim pHorizontOutput, pVertInput As Point
            If fields.GetMaxIndexHorizontal(outputIndex.Y, outputIndex.X + 1, fields.GetHMaxValue(outputIndex.X + Link.Deep), maxHLimit, statusLimit, maxHInput) = False OrElse _
                fields.GetMaxIndexHorizontal(inputIndex.Y, inputIndex.X - 1, fields.GetHMinValue(inputIndex.X - Link.Deep), minHLimit, statusLimit, maxHInput) = False Then
                Return New Point() {Point.Empty}
            End If

            ' Row just above the input block, and row at the output block's bottom.
            Dim maxVOutput As Integer = fields.GetIndexByValueHeight(rectInput.Top) - 1
            Dim minVInput As Integer = fields.GetIndexByValueHeight(rectOutput.Bottom)
            Dim minHIndex As Integer = fields.GetIndexByValueWidth(rectOutput.Left)
            Dim maxHIndex As Integer = fields.GetIndexByValueWidth(rectInput.Right)
            ' Candidate columns are ordered from their midpoint, computed here as a plain average.
            Dim indexListVValue As Integer() = GetIndexArray(maxHIndex, minHIndex, (maxHIndex + minHIndex) \ 2)
            Dim maxOutHOutput As Integer = inputIndex.X - 2
            Dim minOutHInput As Integer = outputIndex.X + 1
            For Each index As Integer In indexListVValue
                status = Edit.Links.Fields.Availability.Unoccupied

                'We repair the height value of the output shape
                'REZRED
                If fields.GetMaxIndexVertical(index, minVInput, fields.GetVMinValue(maxVOutput - Link.Deep), maxVertOutput, status) = True AndAlso maxVertOutput <= maxVOutput Then
                    Dim pVertEnd As New Point(0, -1)
                    For i As Integer = maxVOutput To maxVertOutput Step -1

                        If fields.GetMaxIndexHorizontal(i, index, minHLimit, maxOutHVert, status, maxHInput) = True AndAlso maxOutHVert <= maxOutHOutput Then
                            If (status And Edit.Links.Fields.Availability.Unoccupied) > 0 OrElse (statusLimit And Edit.Links.Fields.Availability.Unoccupied) > 0 Then

                                If fields.GetFirstAvailableVertical(GetIndexArray(maxOutHVert, maxOutHOutput, maxOutHOutput + 1), _
                                                                           i, inputIndex.Y, minHVert) = False Then
                                    maxOutHOutput = maxOutHVert - 1
                                    Continue For
                                End If
                            Else
                                'NEED REVOLUTION
                                If fields.GetFirstAvailableVerticalLuxe(GetIndexArray(maxOutHVert, maxOutHOutput, maxOutHOutput + 1), _
                                                                           i, inputIndex.Y, minHVert) = False Then
                                    maxOutHOutput = maxOutHVert - 1
                                    Continue For
                                End If
                            End If

                            pVertEnd.Y = i
                            pVertEnd.X = minHVert
                            maxOutHOutput = minHVert
                            Exit For
                        End If

                    Next
                    'end for
                    If maxOutHOutput < minHLimit Then
                        Exit For
                    End If

                    If pVertEnd.Y >= 0 Then
                        'pvertEnd is availlable
                        status = Edit.Links.Fields.Availability.Unoccupied
                        If fields.GetMaxIndexVertical(index, minVInput, fields.GetVMaxValue(minVInput + Link.Deep), pVertStart, status) = True Then
                            'vertstart is availlable we going to torchon to the left
                            For i As Integer = minVInput To pVertStart
                                If fields.GetMaxIndexHorizontal(i, index, maxHLimit, maxInHVert, status, maxHInput) = True AndAlso maxInHVert >= minOutHInput Then
                                    If (status And Edit.Links.Fields.Availability.Unoccupied) > 0 OrElse (statusLimit And Edit.Links.Fields.Availability.Unoccupied) > 0 Then

                                        If fields.GetFirstAvailableVertical(GetIndexArray(minOutHInput, maxInHVert, minOutHInput - 1), _
                                                                                   i, outputIndex.Y, maxHVert) = False Then
                                            minOutHInput = maxInHVert + 1
                                            Continue For
                                        End If
                                    Else
                                        'NEED REVOLUTION
                                        If fields.GetFirstAvailableVerticalLuxe(GetIndexArray(minOutHInput, maxInHVert, minOutHInput - 1), _
                                                                              i, outputIndex.Y, maxHVert) = False Then
                                            minOutHInput = maxInHVert + 1
                                            Continue For
                                        End If

                                    End If

                                    'all point are available

                                    pHorizontOutput.Y = pVertEnd.Y
                                    pHorizontOutput.X = pVertEnd.X

                                    pVertInput.Y = i
                                    pVertInput.X = maxHVert
                                    Dim index2 As Integer = index

                                    ' Input, up at the first drop column, across to the middle
                                    ' column, down to the low row, across to the second drop
                                    ' column, down to the output row, output.
                                    Return New Point() {inputIndex, _
                                                        New Point(pHorizontOutput.X, inputIndex.Y), _
                                                        pHorizontOutput, _
                                                        New Point(index2, pHorizontOutput.Y), _
                                                        New Point(index2, pVertInput.Y), _
                                                        pVertInput, _
                                                        New Point(pVertInput.X, outputIndex.Y), _
                                                        outputIndex}

                                End If
                            Next
                            If minOutHInput > maxHLimit Then
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next

            Return New Point() {Point.Empty}

        End Function
#End Region 'From Top to Top

#Region "SH path"
        ''' <summary>
        ''' Stores value under key, adding one to the key while it is taken, so equal costs keep
        ''' their insertion order. Example: two routes that both cost 40 are stored under 40 and 41,
        ''' and the one added first is tried first.
        ''' </summary>
        Private Shared Sub AddDic(ByVal dic As SortedDictionary(Of Integer, Integer), ByVal key As Integer, ByVal value As Integer)
            Do While dic.ContainsKey(key)
                key += 1
            Loop
            dic.Add(key, value)
        End Sub

        ''' <summary>
        ''' Ranks four detours (bottom-top, top-bottom, top-top, bottom-bottom) by a pixel cost and
        ''' tries them cheapest first, stopping at the first result with more than one point. If
        ''' every attempt fails, the last attempt's one-element result is returned.
        ''' </summary>
        Private Shared Function GetSHPath(ByVal fields As Edit.Links.Fields, ByVal pointInput As Point, ByVal pointOutput As Point, ByVal [in] As Rectangle, ByVal out As Rectangle, ByVal shapeList As ShapeCollection) As PointF()
            Dim dic As New SortedDictionary(Of Integer, Integer)

            'FROM OUTPUT BOTTOM
            'TO INPUT BOTTOM
            AddDic(dic, pointOutput.Y - out.Top + [in].Bottom - pointInput.Y + Link.DoubleDistance + [in].Bottom - out.Top, 0)

            'FROM INPUT BOTTOM
            'TO OUTPUT BOTTM
            AddDic(dic, pointInput.Y - [in].Top + out.Bottom - pointOutput.Y + Link.DoubleDistance + out.Bottom - [in].Top, 1)

            'FROM TOP TOP
            AddDic(dic, pointInput.Y - [in].Top + pointOutput.Y - out.Top + Math.Abs(out.Top - [in].Top), 2)

            'FROM BOTTOM BOTTOM
            AddDic(dic, [in].Bottom - pointInput.Y + out.Bottom - pointOutput.Y + Math.Abs(out.Bottom - [in].Bottom), 3)

            Dim result() As PointF = New PointF(0) {}
            ' SortedDictionary enumerates values in ascending key order, so the cheapest detour
            ' comes first.
            For Each Value As Integer In dic.Values
                Select Case Value
                    Case 0
                        result = Link.GetBottomTopPath(fields, pointInput, pointOutput, [in], out, shapeList)
                    Case 1
                        result = Link.GetTopBottomPath(fields, pointInput, pointOutput, [in], out, shapeList)
                    Case 2
                        result = Link.GetTopTopPathGeneral(fields, pointInput, pointOutput, [in], out, shapeList)
                    Case 3
                        result = Link.GetBottomBottomPathGeneral(fields, pointInput, pointOutput, [in], out, shapeList)
                End Select
                ' More than one point means success; failures are single-element arrays.
                If result.Length > 1 Then
                    Exit For
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Grid version of GetSHPath with the same four costs, calling the index builders instead.
        ''' </summary>
        Private Shared Function GetSHIndexPath(ByVal fields As Edit.Links.Fields, ByRef inputIndex As Point, ByRef outputIndex As Point, ByRef pointInput As Point, ByRef pointOutput As Point, ByVal [in] As Rectangle, ByVal out As Rectangle, ByVal shapeList As ShapeCollection) As Point()
            Dim dic As New SortedDictionary(Of Integer, Integer)
            'FROM OUTPUT BOTTOM
            'TO INPUT BOTTOM
            AddDic(dic, pointOutput.Y - out.Top + [in].Bottom - pointInput.Y + Link.DoubleDistance + [in].Bottom - out.Top, 0)

            'FROM INPUT BOTTOM
            'TO OUTPUT BOTTM
            AddDic(dic, pointInput.Y - [in].Top + out.Bottom - pointOutput.Y + Link.DoubleDistance + out.Bottom - [in].Top, 1)

            'FROM TOP TOP
            AddDic(dic, pointInput.Y - [in].Top + pointOutput.Y - out.Top + Math.Abs(out.Top - [in].Top), 2)

            'FROM BOTTOM BOTTOM
            AddDic(dic, [in].Bottom - pointInput.Y + out.Bottom - pointOutput.Y + Math.Abs(out.Bottom - [in].Bottom), 3)

            Dim result() As Point = New Point(0) {}
            For Each Value As Integer In dic.Values
                Select Case Value
                    Case 0
                        result = Link.GetBottomTopIndexPath(fields, inputIndex, outputIndex, [in], out, shapeList)
                    Case 1
                        result = Link.GetTopBottomIndexPath(fields, inputIndex, outputIndex, [in], out, shapeList)
                    Case 2
                        result = Link.GetTopTopIndexPathGeneral(fields, inputIndex, outputIndex, pointInput, pointOutput, [in], out, shapeList)

                    Case 3
                        result = Link.GetBottomBottomIndexPathGeneral(fields, inputIndex, outputIndex, pointInput, pointOutput, [in], out, shapeList)

                End Select
                If result.Length > 1 Then
                    Exit For
                End If
            Next
            Return result
        End Function
#End Region 'SH path
#End Region 'U path

#Region "Z path"


#Region "Rectangle"
        ''' <summary>
        ''' Pads an output block 12 pixels left, up and down, leaving the right edge where it was.
        ''' Example: (100, 50, 80, 60) becomes (88, 38, 92, 84), and the right edge stays at 180.
        ''' </summary>
        Friend Shared Function GetOutputRectangle(ByVal rect As Rectangle) As Rectangle
            Return New Rectangle(rect.X - Link.LinkDistance, rect.Y - Link.LinkDistance, rect.Width + Link.LinkDistance, rect.Height + DoubleDistance)
        End Function
        ''' <summary>
        ''' Pads an input block 12 pixels right, up and down, keeping the left edge. Example: (100,
        ''' 50, 80, 60) becomes (100, 38, 92, 84), with the right edge at 192.
        ''' </summary>
        Friend Shared Function GetInputRectangle(ByVal rect As Rectangle) As Rectangle
            Return New Rectangle(rect.X, rect.Y - Link.LinkDistance, rect.Width + Link.LinkDistance, rect.Height + DoubleDistance)
        End Function
#End Region 'Rectangle
        ''' <summary>
        ''' Routes between the given ports rather than this link's own, using this link's
        ''' GlobalManager. The result is returned, not stored in Path.
        ''' </summary>
        Public Function GetBasicPath(inputPort As InputPort, outputport As OutputPort, ByVal shapelist As ShapeCollection) As PointF()
            Dim fields As Edit.Links.Fields = Me.m_GlobalManager.Fields
            Dim pointInput As Point = Point.Round(inputPort.PortLocation)
            Dim pointOutput As Point = Point.Round(outputport.PortLocation)
            Dim rectInput As Rectangle = Link.GetInputRectangle(inputPort.Parent.GetBounds)
            Dim rectOutput As Rectangle = Link.GetOutputRectangle(outputport.Parent.GetBounds)
            Return Link.GetBasicPath(Me.m_GlobalManager, fields, pointInput, pointOutput, rectInput, rectOutput, shapelist)

        End Function

        ''' <summary>
        ''' Cell-index variant of the method above, with the same padding.
        ''' </summary>
        Public Function GetBasicIndexPath(inputPort As InputPort, outputport As OutputPort, ByVal shapelist As ShapeCollection) As Point()
            Dim fields As Edit.Links.Fields = Me.m_GlobalManager.Fields
            Dim pointInput As Point = Point.Round(inputPort.PortLocation)
            Dim pointOutput As Point = Point.Round(outputport.PortLocation)
            Dim rectInput As Rectangle = Link.GetInputRectangle(inputPort.Parent.GetBounds)
            Dim rectOutput As Rectangle = Link.GetOutputRectangle(outputport.Parent.GetBounds)
            Return Link.GetBasicIndexPath(Me.m_GlobalManager, fields, pointInput, pointOutput, rectInput, rectOutput, shapelist)

        End Function


#Region "ZPath"

        ''' <summary>
        ''' Six-point template whose two verticals meet at one turn column. p(2) stays on the input
        ''' row and p(3) on the output row, both at the column GetHorizontalTurnValue picks between
        ''' p(1) and p(4).
        ''' </summary>
        Private Shared Function GetPathInOutOutIn(ByVal fields As Edit.Links.Fields, ByVal pointInput As Point, ByVal pointOutput As Point, ByVal rectInput As Rectangle, ByVal rectOutput As Rectangle, ByVal shapeList As ShapeCollection) As PointF()
            Dim p() As Drawing.PointF = Link.InitPointArray(pointInput, pointOutput)
            p(2).Y = p(1).Y
            p(3).Y = p(4).Y


            p(3).X = Link.GetHorizontalTurnValue(fields, Point.Round(p(1)), Point.Round(p(4)))

            p(2).X = p(3).X

            Return p
        End Function

        ''' <summary>
        ''' Rectangle from p1 to p2, whose width or height may be negative;
        ''' PointManager.ConvertRectangle receives it as built.
        ''' </summary>
        Private Shared Function GetRectangleFromPoint(ByVal p1 As Drawing.PointF, ByVal p2 As Drawing.PointF) As Rectangle
            Return Edit.Formats.PointManager.ConvertRectangle(New Rectangle(CInt(p1.X), CInt(p1.Y), CInt(p2.X - p1.X), CInt(p2.Y - p1.Y)))
        End Function

        ''' <summary>
        ''' Places the crossing row halfway through the vertical gap below the input block: output
        ''' top - (output top - input bottom) \ 2. Example: an input bottom at 200 and an output top
        ''' at 260 give 230. The legs use the skeleton's stub X values.
        ''' </summary>
        Private Shared Function GetPathInOutNotOutIn(ByVal pointInput As Point, ByVal pointOutput As Point, ByVal rectInput As Rectangle, ByVal rectOutput As Rectangle, ByVal shapeList As ShapeCollection) As PointF()
            Dim p() As Drawing.PointF = Link.InitPointArray(pointInput, pointOutput)
            p(3).Y = CInt(rectOutput.Y - ((rectOutput.Y) - (rectInput.Y + rectInput.Height)) \ 2)
            p(2).Y = p(3).Y
            Return p
        End Function

        ''' <summary>
        ''' Same point layout as GetPathInOutOutIn; only the branch that calls it differs.
        ''' </summary>
        Private Shared Function GetPathOutInOutIn(ByVal fields As Edit.Links.Fields, ByVal pointInput As Point, ByVal pointOutput As Point, ByVal rectInput As Rectangle, ByVal rectOutput As Rectangle, ByVal shapeList As ShapeCollection) As PointF()
            Dim p() As Drawing.PointF = Link.InitPointArray(pointInput, pointOutput)

            p(2).Y = p(1).Y
            p(3).Y = p(4).Y


            p(3).X = Link.GetHorizontalTurnValue(fields, Point.Round(p(1)), Point.Round(p(4)))


            p(2).X = p(3).X

            Return p
        End Function


        ''' <summary>
        ''' Pixel wrapper around GetZIndexPath that overwrites the end X values with the exact port
        ''' X values.
        ''' </summary>
        Private Shared Function GetZPath(ByVal manager As GlobalManager, ByVal fields As Edit.Links.Fields, ByRef pointInput As Point, ByRef pointOutput As Point, ByRef rectInput As Rectangle, ByRef rectOutput As Rectangle, ByVal shapeList As ShapeCollection) As PointF()
            Dim rOut As Point = fields.GetIndexPoint(pointOutput)
            Dim rIn As Point = fields.GetIndexPoint(pointInput)
            Dim result() As PointF = fields.GetValuePath(Link.GetZIndexPath(manager, fields, rIn, rOut, pointInput, pointOutput, rectInput, rectOutput, shapeList))

            result(0).X = pointInput.X
            result(result.Length - 1).X = pointOutput.X
            Return result
        End Function
        ''' <summary>
        ''' Asks other links to step aside. The occupancy values reported on the input row and the
        ''' output row are used as keys into LinkManager.OutputManagers. A matching manager is asked
        ''' to MoveAwayAt the stretch of that row from the port toward the other port's column, and
        ''' SetPaths is called when it moves. Returns True if either manager moved, and changes
        ''' other links' paths as a side effect.
        ''' </summary>
        Private Shared Function MoveBlockingPaths(ByVal manager As GlobalManager,
                                                  ByVal fields As Edit.Links.Fields,
                                                  ByRef inputIndex As Point, ByRef outputIndex As Point,
                                                  ByVal inputOccupiedValue As Integer, ByVal outputOccupiedValue As Integer) As Boolean

            Dim outPortManager As Edit.Links.OutputLinkManager
            Dim isMoved As Boolean = False
            ' inputOccupiedValue is the value that GetZIndexPath received from the input row's
            ' run.
            If manager.LinkManager.OutputManagers.ContainsKey(inputOccupiedValue) Then
                outPortManager = manager.LinkManager.OutputManagers(inputOccupiedValue)
                If outPortManager.MoveAwayAt(inputIndex, New Point(outputIndex.X, inputIndex.Y)) = True Then
                    isMoved = True
                    outPortManager.SetPaths()
                End If
            End If
            If manager.LinkManager.OutputManagers.ContainsKey(outputOccupiedValue) Then
                outPortManager = manager.LinkManager.OutputManagers(outputOccupiedValue)
                If outPortManager.MoveAwayAt(outputIndex, New Point(inputIndex.X, outputIndex.Y)) = True Then
                    isMoved = True
                    outPortManager.SetPaths()
                End If
            End If
            Return isMoved
        End Function

        ''' <summary>
        ''' Looks for a four-point Z with one vertical leg at a column both port rows can reach. It
        ''' measures the output row's run rightward and the input row's run leftward, and the band
        ''' between them should be at least 5 cells wide. A narrow or missing band triggers one
        ''' MoveBlockingPaths attempt and a recount. Inside the band, a column with a fully free
        ''' vertical between the rows wins; the first contour-occupied column is kept as a fallback.
        ''' </summary>
        Private Shared Function GetZIndexPath(ByVal manager As GlobalManager, ByVal fields As Edit.Links.Fields, ByRef inputIndex As Point, ByRef outputIndex As Point, ByRef pointInput As Point, ByRef pointOutput As Point, ByVal rectInput As Rectangle, ByVal rectOutput As Rectangle, ByVal shapeList As ShapeCollection) As Point()
            Dim status As Edit.Links.Fields.Availability = Edit.Links.Fields.Availability.Unoccupied
            Dim maxIndexOutput As Integer
            Dim minIndexOutput As Integer
            Dim lastMaxIndexOutput As Integer = 0
            Dim lastMinIndexOutput As Integer = 0
            Dim isDone As Boolean = False
            Dim numberOfAttempt As Integer = 0
            Const MaxNumberOfAttempt As Integer = 1
            ' Runs at most two passes. A first pass that fails, or finds a band under 5 cells,
            ' calls MoveBlockingPaths. The second pass keeps what it finds unless a run is still
            ' blocked. Example: a band of 3 cells on both passes exits after the second pass with
            ' numberOfAttempt at 2.
            Do Until isDone = True AndAlso (System.Math.Abs(minIndexOutput - maxIndexOutput) >= 5 OrElse numberOfAttempt > MaxNumberOfAttempt)

                isDone = fields.GetMaxIndexHorizontal(outputIndex.Y,
                                                       outputIndex.X + 1,
                                                       inputIndex.X - 1,
                                                       minIndexOutput,
                                                       status,
                                                       lastMinIndexOutput, True)

                ' And evaluates both operands, so both reaches are refreshed on every pass. The
                ' input run must not pass the output run.
                isDone = isDone And fields.GetMaxIndexHorizontal(inputIndex.Y, inputIndex.X - 1, outputIndex.X + 1, maxIndexOutput, status, lastMaxIndexOutput, True)
                isDone = isDone And maxIndexOutput <= minIndexOutput

                If isDone = False OrElse System.Math.Abs(minIndexOutput - maxIndexOutput) < 5 Then
                    ' MoveBlockingPaths runs only on the first pass. If a run failed and either
                    ' nothing moved or this is already the second pass, there is no route.
                    If numberOfAttempt > 0 OrElse Link.MoveBlockingPaths(manager,
                                                                         fields,
                                                                         inputIndex,
                                                                         outputIndex,
                                                                         lastMaxIndexOutput,
                                                                         lastMinIndexOutput) = False Then
                        If isDone = False Then
                            Return New Point() {Point.Empty}

                        End If
                    End If


                    numberOfAttempt += 1
                End If

            Loop

            Dim previousCase As Boolean = False

            Dim previousValue As Integer
            ' Bands of up to 10 cells are scanned directly, starting from the column midway
            ' between the ports.
            If System.Math.Abs(minIndexOutput - maxIndexOutput) <= 10 Then
                Dim indexVOutPut As Integer() = GetIndexArray(maxIndexOutput, minIndexOutput, (outputIndex.X + inputIndex.X) \ 2)
                For Each xIndex As Integer In indexVOutPut
                    ' Availability of the whole vertical span between the two port rows at this
                    ' column.
                    status = fields.GetVerticalAvailability(xIndex, outputIndex.Y, inputIndex.Y)

                    Select Case status

                        Case Edit.Links.Fields.Availability.Unoccupied
                            Dim index As Integer = xIndex
                            Return New Point() {inputIndex, _
                                                New Point(index, inputIndex.Y), _
                                                New Point(index, outputIndex.Y), _
                                                outputIndex}

                        Case Edit.Links.Fields.Availability.ContourOccupied
                            If previousCase = False Then
                                previousValue = xIndex
                                previousCase = True
                                Continue For
                            End If
                        Case Else
                            'nothing to do

                    End Select
                Next

            Else
                ' Wider bands are narrowed to the rectangles that
                ' LinkManager.GetVerticalRectanglePath finds in the pixel area between the band
                ' edges and the port rows. They are tried in key order.
                Dim rects As SortedDictionary(Of Integer, Rectangle) = Edit.Links.LinkManager.GetVerticalRectanglePath(GetRectangleFromPoint(New System.Drawing.Point(fields.GetValueByIndexWidth(maxIndexOutput), pointInput.Y), New System.Drawing.Point(fields.GetValueByIndexWidth(minIndexOutput), pointOutput.Y)), shapeList)


                For Each rect As Rectangle In rects.Values
                    maxIndexOutput = fields.GetIndexByValueWidth(rect.Left)
                    minIndexOutput = fields.GetIndexByValueWidth(rect.Right)
                    Dim indexVOutPut As Integer() = GetIndexArray(maxIndexOutput, minIndexOutput, (outputIndex.X + inputIndex.X) \ 2)
                    For Each xIndex As Integer In indexVOutPut
                        status = fields.GetVerticalAvailability(xIndex, outputIndex.Y, inputIndex.Y)
                        Select Case status
                            Case Edit.Links.Fields.Availability.Unoccupied
                                Dim index As Integer = xIndex
                                Return New Point() {inputIndex, _
                                                    New Point(index, inputIndex.Y), _
                                                    New Point(index, outputIndex.Y), _
                                                    outputIndex}

                            Case Edit.Links.Fields.Availability.ContourOccupied
                                If previousCase = False Then
                                    previousValue = xIndex
                                    previousCase = True
                                    Continue For
                                End If
                            Case Else
                                'nothing to do

                        End Select
                    Next
                Next
            End If


            ' Fallback when no free column exists: the first contour-occupied column seen.
            If previousCase Then

                Return New Point() {inputIndex, _
                                              New Point(previousValue, inputIndex.Y), _
                                              New Point(previousValue, outputIndex.Y), _
                                              outputIndex}

            End If
            Return New Point() {Point.Empty}


        End Function

        ''' <summary>
        ''' Pixel wrapper around GetSIndexPath that overwrites the end X values with the exact port
        ''' X values.
        ''' </summary>
        Private Shared Function GetSPath(ByVal fields As Edit.Links.Fields, ByRef pointInput As Point, ByRef pointOutput As Point, ByVal rectInput As Rectangle, ByVal rectOutput As Rectangle, ByVal shapeList As ShapeCollection) As PointF()
            Dim rOut As Point = fields.GetIndexPoint(pointOutput)
            Dim rIn As Point = fields.GetIndexPoint(pointInput)
            Dim result() As PointF = fields.GetValuePath(Link.GetSIndexPath(fields, rIn, rOut, pointInput, pointOutput, rectInput, rectOutput, shapeList))
            result(0).X = pointInput.X
            result(result.Length - 1).X = pointOutput.X
            Return result

        End Function

        ''' <summary>
        ''' Searches for a six-point S between vertically separated blocks: along the input row to a
        ''' drop column, to a crossing row, across it, to a column on the output side, then to the
        ''' output row. Both port rows must be able to leave their port cell within Deep cells.
        ''' Crossing rows come from the rectangles LinkManager.GetHorizontalRectanglePath finds
        ''' between the ports, each scanned from its middle row. A fully free crossing row returns
        ''' at once; the first contour-occupied row that yields both drops is kept as a fallback.
        ''' </summary>
        Private Shared Function GetSIndexPath(ByVal fields As Edit.Links.Fields, ByVal inputIndex As Point, ByVal outputIndex As Point, ByRef pointInput As Point, ByRef pointOutput As Point, ByVal rectInput As Rectangle, ByVal rectOutput As Rectangle, ByVal shapeList As ShapeCollection) As Point()
            Dim status As Edit.Links.Fields.Availability = Edit.Links.Fields.Availability.Unoccupied
            Dim statusLimit As Edit.Links.Fields.Availability = Edit.Links.Fields.Availability.Unoccupied

            Dim maxOutputIndex As Integer
            Dim minOutputIndex As Integer
            Dim minInputIndex As Integer

            ' A reach equal to the port column means the port row cannot move at all.
            If fields.GetMaxIndexHorizontal(outputIndex.Y, outputIndex.X + 1, fields.GetHMaxValue(outputIndex.X + Link.Deep), maxOutputIndex, statusLimit, minOutputIndex) = False _
                OrElse maxOutputIndex = outputIndex.X OrElse _
                fields.GetMaxIndexHorizontal(inputIndex.Y, inputIndex.X - 1, fields.GetHMinValue(inputIndex.X - Link.Deep), minInputIndex, statusLimit, minOutputIndex) = False _
                OrElse minInputIndex = inputIndex.X Then
                Return New Point() {Point.Empty}
            End If
            Dim sign As Integer = CInt(IIf(inputIndex.Y <= outputIndex.Y, 1, -1))
            Dim rects As SortedDictionary(Of Integer, Rectangle) = Edit.Links.LinkManager.GetHorizontalRectanglePath(GetRectangleFromPoint(pointInput, pointOutput), shapeList)
            Dim foundAtIn As Boolean = False
            Dim indexs(2) As Integer


            For Each rect As Rectangle In rects.Values
                Dim minY As Integer = fields.GetIndexByValueHeight(rect.Top)
                Dim maxY As Integer = fields.GetIndexByValueHeight(rect.Bottom)
                Dim indexs2 As Integer() = GetIndexArray(minY, maxY, (minY + maxY) \ 2)
                Dim maxInputIndex As Integer
                Dim maxOutputIndex2 As Integer
                For Each index As Integer In indexs2
                    ' Availability of the whole crossing between the two port columns on this row.
                    Select Case fields.GetHorizontalAvailability(index, inputIndex.X - 1, outputIndex.X + 1)
                        Case Edit.Links.Fields.Availability.Unoccupied
                            status = Edit.Links.Fields.Availability.Unoccupied
                            ' Run along the crossing row from one cell left of the input toward
                            ' the input row's reach. The first column in that run with a free
                            ' vertical from the input row becomes the input-side drop.
                            If fields.GetMaxIndexHorizontal(index, inputIndex.X - 1, minInputIndex, maxInputIndex, status, minOutputIndex) Then
                                'Second Test OutputIndex

                                If fields.GetFirstAvailableVertical(GetIndexArray(maxInputIndex, inputIndex.X - 1, False, True), inputIndex.Y, index, maxInputIndex) Then
                                    status = Edit.Links.Fields.Availability.Unoccupied
                                    ' Output side, found the same way from the output column out
                                    ' to the output row's reach on this row.
                                    If fields.GetMaxIndexHorizontal(index, outputIndex.X, maxOutputIndex, maxOutputIndex2, status, minOutputIndex) Then

                                        If fields.GetFirstAvailableVertical(GetIndexArray(outputIndex.X, maxOutputIndex2, True, False), index, outputIndex.Y, maxOutputIndex2) Then

                                            Return New Point() {inputIndex, _
                                                              New Point(maxInputIndex, inputIndex.Y), _
                                                              New Point(maxInputIndex, index), _
                                                              New Point(maxOutputIndex2, index), _
                                                              New Point(maxOutputIndex2, outputIndex.Y), _
                                                              outputIndex}


                                        End If

                                    End If

                                End If

                            End If
                        Case Edit.Links.Fields.Availability.ContourOccupied
                            ' Only the first qualifying contour-occupied row is remembered;
                            ' foundAtIn blocks later ones.
                            If foundAtIn = True OrElse fields.GetMaxIndexHorizontal(index, inputIndex.X - 1, minInputIndex, maxInputIndex, status, minOutputIndex) = False Then
                                Continue For
                            End If

                            'Second Test OutputIndex
                            If fields.GetFirstAvailableVertical(GetIndexArray(maxInputIndex, inputIndex.X - 1, False, True), inputIndex.Y, index, maxInputIndex) = False Then
                                Continue For
                            End If

                            If fields.GetMaxIndexHorizontal(index, outputIndex.X, maxOutputIndex, maxOutputIndex2, status, minOutputIndex) = False OrElse fields.GetFirstAvailableVertical(GetIndexArray(outputIndex.X, maxOutputIndex2, True, False), index, outputIndex.Y, maxOutputIndex2) = False Then
                                Continue For
                            End If
                            foundAtIn = True
                            ' Fallback row and its two drop columns.
                            indexs(0) = index
                            indexs(1) = maxInputIndex
                            indexs(2) = maxOutputIndex2

                        Case Else

                    End Select
                Next

            Next
            If foundAtIn Then

                Return New Point() {inputIndex, _
                                                  New Point(indexs(1), inputIndex.Y), _
                                                  New Point(indexs(1), indexs(0)), _
                                                  New Point(indexs(2), indexs(0)), _
                                                  New Point(indexs(2), outputIndex.Y), _
                                                  outputIndex}


            End If
            Return New Point() {Point.Empty}

        End Function

#End Region 'Zpath

#Region "Determine the turn valure"

        ''' <summary>
        ''' Picks the pixel X of a vertical leg between two points. From the middle column it scans
        ''' toward the start column and, separately, toward the end column for the first column with
        ''' a free vertical between the two rows, using Y = 1 as a found flag. The hit nearer the
        ''' middle wins, ties going to the end side; with one hit that one is used, and with none
        ''' the middle. Example: start 10, end 30, middle 20, hits at 18 and 23: |2| &lt; |3| picks
        ''' 18.
        ''' </summary>
        Private Shared Function GetHorizontalTurnValue(ByVal fields As Edit.Links.Fields, ByVal startPoint As Point, ByVal endPoint As Point) As Integer
            Dim startIndexPoint As Point = fields.GetIndexPoint(startPoint)
            Dim endIndexPoint As Point = fields.GetIndexPoint(endPoint)
            ' Integer division truncates, so start 10 and end 25 give a middle of 10 + 7 = 17.
            Dim midIndex As Integer = startIndexPoint.X + (endIndexPoint.X - startIndexPoint.X) \ 2
            Dim firstStep As System.Drawing.Point
            Dim secondStep As System.Drawing.Point


            For i As Integer = midIndex To startIndexPoint.X Step CInt(IIf(midIndex <= startIndexPoint.X, 1, -1))
                If fields.IsVerticalAvailable(i, startIndexPoint.Y, endIndexPoint.Y) = True Then
                    firstStep.X = i
                    firstStep.Y = 1
                    Exit For
                End If
            Next

            For j As Integer = midIndex To endIndexPoint.X Step CInt(IIf(midIndex <= endIndexPoint.X, 1, -1))
                If fields.IsVerticalAvailable(j, startIndexPoint.Y, endIndexPoint.Y) = True Then
                    secondStep.X = j
                    secondStep.Y = 1
                    Exit For
                End If
            Next

            If firstStep.Y > 0 AndAlso secondStep.Y > 0 Then
                firstStep.X = CInt(IIf(System.Math.Abs(midIndex - firstStep.X) < System.Math.Abs(midIndex - secondStep.X), firstStep.X, secondStep.X))
            ElseIf firstStep.Y <= 0 Then
                If secondStep.Y > 0 Then
                    firstStep.X = secondStep.X

                Else
                    firstStep.X = midIndex

                End If
            End If


            Return fields.GetValueByIndexWidth(firstStep.X)
        End Function

#End Region 'Determine the turn valure

        ''' <summary>
        ''' Mirror of GetPathInOutNotOutIn for an output block above the input: the crossing row
        ''' sits halfway between the output bottom and the input top.
        ''' </summary>
        Private Shared Function GetPathOutInNotOutIn(ByVal pointInput As Point, ByVal pointOutput As Point, ByVal rectInput As Rectangle, ByVal rectOutput As Rectangle, ByVal shapeList As ShapeCollection) As PointF()
            Dim p() As Drawing.PointF = Link.InitPointArray(pointInput, pointOutput)

            p(3).Y = CInt(rectInput.Y - ((rectInput.Y) - (rectOutput.Y + rectOutput.Height)) \ 2)
            p(2).Y = p(3).Y
            Return p
        End Function

        ''' <summary>
        ''' Puts the turn column at the centre of the first rectangle (lowest key) that
        ''' LinkManager.GetVerticalRectanglePath finds between the two stubs. If it finds none,
        ''' GetHorizontalTurnValue picks the column.
        ''' </summary>
        Private Shared Function GetPathOutIn(ByVal fields As Edit.Links.Fields, ByVal pointInput As Point, ByVal pointOutput As Point, ByVal rectInput As Rectangle, ByVal rectOutput As Rectangle, ByVal shapeList As ShapeCollection) As PointF()
            Dim p() As Drawing.PointF = Link.InitPointArray(pointInput, pointOutput)
            Dim rects As SortedDictionary(Of Integer, Rectangle) = Edit.Links.LinkManager.GetVerticalRectanglePath(GetRectangleFromPoint(p(1), p(4)), shapeList)

            p(2).Y = p(1).Y
            p(3).Y = p(4).Y
            If rects.Count > 0 Then
                For Each rect As Rectangle In rects.Values
                    p(3).X = rect.X + rect.Width \ 2
                    Exit For
                Next
            Else
                p(3).X = Link.GetHorizontalTurnValue(fields, Point.Round(p(1)), Point.Round(p(4)))

            End If
            p(2).X = p(3).X
            Return p
        End Function
        'V
        Private Shared Function GetPathOutInShort(ByVal pointInput As Point, ByVal pointOutput As Point, ByVal rectInput As Rectangle, ByVal rectOutput As Rectangle) As Drawing.PointF()
            ' Handles an output block whose right edge is 1 to 2 × MinDistance pixels left of the
            ' input block. The gap must exceed MinDistance; otherwise the Case range -200 to
            ' MinDistance returns a one-element array, meaning no route. Example: input X 150,
            ' output right 120 and MinDistance 10 give a gap of 30, so the column is 150 - 15 =
            ' 135.
            Dim p() As Drawing.PointF = Link.InitPointArray(pointInput, pointOutput)
            Dim firstSegXValue As Integer = rectInput.X - rectOutput.Right
            Select Case firstSegXValue
                Case -200 To Link.MinDistance
                    ReDim p(0)
                    Return p
                Case Else

            End Select

            p(3).X = CInt(rectInput.X - firstSegXValue \ 2)
            p(1).Y = p(0).Y
            p(4).Y = p(5).Y
            p(2).Y = p(1).Y
            p(3).Y = p(4).Y
            p(2).X = p(3).X
            ' p(1) to p(4) collapse onto one column, giving a three-segment Z with duplicated
            ' corner points.
            p(1).X = p(2).X
            p(4).X = p(3).X
            Return p
        End Function

        ''==============================================================================

        Private Shared Function GetPathByIndex(ByVal index As Integer, ByVal rectUnion As Rectangle, ByVal pointInput As Point, ByVal pointOutput As Point, ByVal rectInput As Rectangle, ByVal rectOutput As Rectangle) As PointF()
            ' Expands the skeleton into the route that GetPathInOut's cost index picked. Index 0
            ' leaves the input upward to MinDistance above its block, crosses at the column
            ' halfway between the input's right and the output's left, and enters from MinDistance
            ' below the output block. Index 1 does the opposite. Indexes 2 and 3 cross above or
            ' below the union of both blocks using six points.
            Dim p() As Drawing.PointF = Link.InitPointArray(pointInput, pointOutput)


            Select Case index
                Case 0
                    ' Grows to eight points: the output moves to p(7) and its stub to p(6),
                    ' freeing p(4) and p(5) for the extra corners.
                    ReDim Preserve p(7)
                    p(7) = p(5)
                    p(6) = p(4)
                    p(5).X = p(6).X
                    p(2).Y = CInt(rectInput.Y - Link.MinDistance)
                    p(3).Y = p(2).Y
                    'REZRED
                    p(3).X = CInt(rectOutput.X - ((rectOutput.X) - rectInput.X - rectInput.Width) \ 2)
                    p(4).X = p(3).X
                    p(4).Y = CInt(rectOutput.Y + rectOutput.Height + Link.MinDistance)
                    p(5).Y = p(4).Y

                Case 1
                    ReDim Preserve p(7)
                    p(7) = p(5)
                    p(6) = p(4)
                    p(5).X = p(6).X
                    p(2).Y = CInt(rectInput.Y + rectInput.Height + Link.MinDistance)
                    p(3).Y = p(2).Y
                    'REZRED
                    p(3).X = CInt(rectOutput.X - ((rectOutput.X) - rectInput.X - rectInput.Width) \ 2)
                    p(4).X = p(3).X
                    p(4).Y = CInt(rectOutput.Y - Link.MinDistance)
                    p(5).Y = p(4).Y
                Case 2
                    p(3).Y = CInt(rectUnion.Y - Link.MinDistance)
                    p(2).Y = p(3).Y
                Case 3
                    p(3).Y = CInt(rectUnion.Y + rectUnion.Height + Link.MinDistance)
                    p(2).Y = p(3).Y
                Case Else
            End Select
            Return p
        End Function

        ''' <summary>
        ''' Routes a link whose input block lies left of its output block, so it must run backwards
        ''' around them. It compares four detour costs built from the port offsets and block edges,
        ''' takes the cheapest with GetMinPath (earlier index on ties), and builds it with
        ''' GetPathByIndex. The union bounds come from a Region measured against g, and the Using
        ''' block disposes that Region.
        ''' </summary>
        Public Shared Function GetPathInOut(ByVal g As Drawing.Graphics, ByVal pointInput As Point, ByVal pointOutput As Point, ByVal rectInput As Rectangle, ByVal rectOutput As Rectangle) As Drawing.PointF()
            Dim idx As Integer
            Using reg As New Region(rectInput)

                reg.Union(rectOutput)
                Dim rectUnion As Rectangle = Rectangle.Round(reg.GetBounds(g))
                ' Distances from each block's top and bottom to the union's edges, used by the
                ' around-the-union costs.
                Dim top1 As Integer = rectInput.Y - rectUnion.Y
                Dim top2 As Integer = rectOutput.Y - rectUnion.Y
                Dim bottom1 As Integer = rectUnion.Y + rectUnion.Height - rectInput.Y - rectInput.Height
                Dim bottom2 As Integer = rectUnion.Y + rectUnion.Height - rectOutput.Y - rectOutput.Height
                'Input entery in left and output entery in left

                Dim p1 As Integer = pointInput.Y - rectInput.Y
                Dim p2 As Integer = (rectInput.Y + rectInput.Height) - pointInput.Y
                Dim p3 As Integer = pointOutput.Y - rectOutput.Y
                Dim p4 As Integer = (rectOutput.Y + rectOutput.Height) - pointOutput.Y


                ' Overlap measures between the blocks' facing edges, used in costs 0 and 1.
                Dim t_b As Integer = (rectInput.Y + rectInput.Height) - rectOutput.Y
                Dim b_t As Integer = (rectOutput.Y + rectOutput.Height) - rectInput.Y


                Dim ps(3) As Integer
                ' Cost 0 adds the input port up to its top, the output bottom up to the input top,
                ' and the output port down to its bottom. Cost 1 is the mirror. Costs 2 and 3 go
                ' around the union's top and bottom.
                ps(0) = p1 + b_t + p4
                ps(1) = p2 + t_b + p3
                ps(2) = p1 + p3 + top1 + top2
                ps(3) = p2 + p4 + bottom1 + bottom2
                idx = Link.GetMinPath(ps)
                Return Link.GetPathByIndex(idx, rectUnion, pointInput, pointOutput, rectInput, rectOutput)

            End Using

        End Function

        ''' <summary>
        ''' Returns the index of the first smallest value; ties keep the earlier index, and an empty
        ''' array gives 0.
        ''' </summary>
        Private Shared Function GetMinPath(ByVal p() As Integer) As Integer
            Dim min As Single = Single.PositiveInfinity
            Dim idx As Integer = 0

            For i As Integer = p.GetLowerBound(0) To p.GetUpperBound(0)
                If p(i) < min Then
                    min = p(i)
                    idx = i

                End If
            Next
            Return idx
        End Function

        ''' <summary>
        ''' Gets the path intersect case.
        ''' </summary>
        ''' <param name="g">The g.</param>
        ''' <param name="pointInput">The point input.</param>
        ''' <param name="pointOutput">The point output.</param>
        ''' <param name="rectInput">The rect input.</param>
        ''' <param name="rectOutput">The rect output.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function GetPathIntersectCase(ByVal g As Drawing.Graphics, ByVal pointInput As Point, ByVal pointOutput As Point, ByVal rectInput As Rectangle, ByVal rectOutput As Rectangle) As PointF()
            ' Handles overlapping blocks. Each port is moved MinDistance outward. If the moved
            ' input lands inside the output rectangle, or the moved output inside the input
            ' rectangle, a one-element array means no route. Otherwise one route above and one
            ' below the blocks are built, and the shorter Manhattan length wins, with ties going
            ' to the lower route.
            Dim result() As PointF
            Dim ptInput As New PointF(pointInput.X - MinDistance, pointInput.Y)
            Dim ptOutput As New PointF(pointOutput.X + MinDistance, pointOutput.Y)
            If rectOutput.Contains(CInt(ptInput.X), CInt(ptInput.Y)) = False AndAlso _
               rectInput.Contains(CInt(ptOutput.X), CInt(ptOutput.Y)) = False Then
                Using reg As New Region(rectInput)
                    reg.Union(rectOutput)

                    ' The union bounds depend on g through Region.GetBounds.
                    Dim rectUnion As Rectangle = Rectangle.Round(reg.GetBounds(g))
                    Dim p1() As Drawing.PointF = Link.GetHighOutSidePath(rectUnion, pointInput, pointOutput, rectInput, rectOutput)
                    Dim p2() As Drawing.PointF = Link.GetLowOutSidePath(rectUnion, pointInput, pointOutput, rectInput, rectOutput)
                    Dim len1 As Integer = Link.GetPathLength(p1)
                    Dim len2 As Integer = Link.GetPathLength(p2)
                    'setting on arrety
                    result = CType(IIf(len1 < len2, p1, p2), PointF())
                End Using
            Else
                ReDim result(0)
            End If
            Return result
        End Function
#Region "Path generan"
        ''' <summary>
        ''' Starts with the crossing row 2 × MinDistance above the input block, and moves it above
        ''' the union if it would cut either block. A right-hand vertical that cuts the input block
        ''' moves right of the union; a left-hand vertical that cuts the output block moves left of
        ''' the union.
        ''' </summary>
        Private Shared Function GetHighOutSidePath(ByVal rectUnion As Rectangle, ByVal pointInput As PointF, ByVal pointOutput As PointF, ByVal rectInput As Rectangle, ByVal rectOutput As Rectangle) As PointF()
            Dim result() As Drawing.PointF = Link.InitPointArray(pointInput, pointOutput)

            result(2).Y = CInt(rectInput.Y - 2 * MinDistance)
            result(3).Y = result(2).Y

            ' Crossings are tested on the segment's rectangle; the Rectangle arguments widen to
            ' RectangleF.
            If RectangleFIntersectWithLine(rectInput, result(2), result(3)) OrElse RectangleFIntersectWithLine(rectOutput, result(2), result(3)) Then
                result(2).Y = CInt(rectUnion.Y - 2 * MinDistance)
                result(3).Y = result(2).Y
            End If

            If Link.RectangleFIntersectWithLine(rectInput, result(3), result(4)) Then
                result(3).X = CInt(rectUnion.X + rectUnion.Width + 2 * MinDistance)
                result(4).X = result(3).X
            End If

            If Link.RectangleFIntersectWithLine(rectOutput, result(1), result(2)) Then
                result(1).X = CInt(rectUnion.X - 2 * MinDistance)
                result(2).X = result(1).X
            End If

            Return result
        End Function

        ''' <summary>
        ''' Mirror below the blocks: it starts 2 × MinDistance under the input block and falls back
        ''' to below the union.
        ''' </summary>
        Private Shared Function GetLowOutSidePath(ByVal rectUnion As Rectangle, ByVal pointInput As Point, ByVal pointOutput As Point, ByVal rectInput As Rectangle, ByVal rectOutput As Rectangle) As PointF()
            Dim result() As Drawing.PointF = Link.InitPointArray(pointInput, pointOutput)

            result(2).Y = CInt(rectInput.Y + rectInput.Height + 2 * MinDistance)
            result(3).Y = result(2).Y
            If Link.RectangleFIntersectWithLine(rectInput, result(2), result(3)) OrElse Link.RectangleFIntersectWithLine(rectOutput, result(2), result(3)) Then
                result(2).Y = CInt(rectUnion.Y + rectUnion.Height + 2 * MinDistance)
                result(3).Y = result(2).Y
            End If
            If Link.RectangleFIntersectWithLine(rectInput, result(3), result(4)) Then
                result(3).X = CInt(rectUnion.X + rectUnion.Width + 2 * MinDistance)
                result(4).X = result(3).X
            End If

            If Link.RectangleFIntersectWithLine(rectOutput, result(1), result(2)) Then
                result(1).X = CInt(rectUnion.X - 2 * MinDistance)
                result(2).X = result(1).X
            End If
            Return result
        End Function

        ''' <summary>
        ''' Tests a segment by turning it into a rectangle with
        ''' PointManager.ConvertRectangleFromLine and calling Rectangle.IntersectsWith.
        ''' </summary>
        Public Shared Function RectangleIntersectWithLine(ByVal rect As Rectangle, ByVal p1 As Point, ByVal p2 As Point) As Boolean
            Return rect.IntersectsWith(Edit.Formats.PointManager.ConvertRectangleFromLine(p1, p2))
        End Function

        Public Shared Function RectangleFIntersectWithLine(ByVal rect As RectangleF, ByVal p1 As PointF, ByVal p2 As PointF) As Boolean
            Return rect.IntersectsWith(Edit.Formats.PointManager.ConvertRectangleFFromLine(p1, p2))
        End Function

        ''' <summary>
        ''' Returns the start index of the first segment that touches rect, beginning with the
        ''' segment from p(1) to p(2). A result of 0 means no hit, so the first segment is not
        ''' tested.
        ''' </summary>
        Public Shared Function RectangleIntersectWithPath(ByVal rect As Rectangle, ByVal p() As Point) As Integer
            For i As Integer = p.GetLowerBound(0) + 1 To p.GetUpperBound(0) - 1
                If Link.RectangleIntersectWithLine(rect, p(i), p(i + 1)) Then
                    Return i
                End If
            Next
            Return 0
        End Function

        ''' <summary>
        ''' Sums the Manhattan lengths of the segments, with CInt rounding the running total at each
        ''' step. Example: (0,0), (0,10), (30,10) gives 40.
        ''' </summary>
        Private Shared Function GetPathLength(ByVal ps() As PointF) As Integer
            Dim length As Integer = 0
            For i As Integer = ps.GetLowerBound(0) + 1 To ps.GetUpperBound(0)
                length = CInt(length + (Math.Abs(ps(i - 1).X - ps(i).X) + Math.Abs(ps(i - 1).Y - ps(i).Y)))
            Next
            Return length
        End Function
#End Region 'Path generan


#End Region 'Z path
#End Region 'Path creation

#Region "Link painting"
        ''' <summary>
        ''' Routing between two real ports while a link is being created. It frees the grid cells
        ''' around both port cells, backing them up in one buffer. It then routes with the
        ''' Graphics-based GetBasicPath on the blocks' raw, unpadded bounds, aligns the end X
        ''' values, draws, and restores the cells. The return value is RuntimeLinkDirection.Center.
        ''' </summary>
        Public Shared Function DrawLink(ByVal sender As Object, ByVal g As Drawing.Graphics, ByVal gManager As GlobalManager, ByVal inputPort As InputPort, ByVal outputPort As OutputPort, ByVal IsFromInput As Boolean, ByVal shapeList As ShapeCollection) As RuntimeLinkDirection
            Dim inputIndex As Point = gManager.Fields.GetIndexPoint(inputPort.PortLocation)
            Dim outputIndex As Point = gManager.Fields.GetIndexPoint(outputPort.PortLocation)
            Dim buffer() As Integer
            Dim linkPath() As PointF
            ' The cells stay freed only while this routing and drawing run; RestorePorts puts them
            ' back afterwards.
            buffer = Link.FreePorts(gManager.Fields, inputIndex, outputIndex)
            linkPath = Link.GetBasicPath(g, gManager.Fields, Point.Round(inputPort.PortLocation), Point.Round(outputPort.PortLocation), inputPort.Parent.GetBounds, outputPort.Parent.GetBounds, shapeList)
            ' Same end alignment that the Path setter applies.
            linkPath = Link.GetAdjusteredPath(linkPath, inputPort, outputPort)
            Link.DrawPath(g, gManager, inputPort, outputPort, linkPath)
            Link.RestorePorts(gManager.Fields, inputIndex, outputIndex, buffer)
            Return RuntimeLinkDirection.Center
        End Function

        Public Shared Sub DrawPath(ByVal g As Drawing.Graphics, ByVal gManager As GlobalManager, ByVal inputPort As InputPort, ByVal outputPort As OutputPort, ByVal points() As PointF)
            ' Round corners are used when BlockRounder exceeds 2, the same rule CreateRegion
            ' applies.
            Link.PaintPoints(g, points, gManager.ColorManager.Pen(Edit.Enums.Colors.CreatingLink), gManager.PaintShadow, gManager.BlockRounder > 2)
            If inputPort IsNot Nothing Then
                inputPort.Paint(g, gManager.ColorManager.Brush(Edit.Enums.Colors.CreatingLink), gManager.ColorManager.Pen(Edit.Enums.Colors.ShapeBord))
            End If
            If outputPort IsNot Nothing Then
                outputPort.Paint(g, gManager.ColorManager.Brush(Edit.Enums.Colors.CreatingLink), gManager.ColorManager.Pen(Edit.Enums.Colors.ShapeBord))
            End If
        End Sub

        ''' <summary>
        ''' Ten slots: 0–4 back up the input side and 5–9 the output side, with 5 passed as the
        ''' count to FreeWithBuckup.
        ''' </summary>
        Private Shared Function FreePorts(ByRef fields As Edit.Links.Fields, ByVal input As Point, ByVal output As Point) As Integer()
            Dim buffer(9) As Integer
            fields.FreeWithBuckup(input, 5, False, buffer, 0)
            fields.FreeWithBuckup(output, 5, False, buffer, 5)
            Return buffer
        End Function

        ''' <summary>
        ''' Must mirror FreePorts exactly: the same points, count, flag and buffer offsets.
        ''' </summary>
        Private Shared Sub RestorePorts(ByRef fields As Edit.Links.Fields, ByVal input As Point, ByVal output As Point, ByVal buffer() As Integer)
            fields.RestoreWithBuckup(input, 5, False, buffer, 0)
            fields.RestoreWithBuckup(output, 5, False, buffer, 5)
        End Sub

        ''' <summary>
        ''' Draws from an input port to the mouse as a four-point Z whose vertical sits at the
        ''' midpoint, but at least 24 pixels left of the port. Example: port X 300 and mouse X 400
        ''' give midpoint 350 and min(276, 350) = 276. Returns Left when the mouse is right of that
        ''' column (400 &gt; 276 here), otherwise Right.
        ''' </summary>
        Public Shared Function DrawLink(ByVal sender As Object, ByVal g As Drawing.Graphics, ByVal gManager As GlobalManager, ByVal inputPort As InputPort, ByVal e As System.Drawing.Point) As RuntimeLinkDirection
            Dim startPoint As PointF = inputPort.PortLocation
            Dim endPoint As New PointF(e.X, e.Y)
            Dim middleX As Integer = CInt(Math.Min(startPoint.X - 24, (startPoint.X + endPoint.X) / 2))
            Dim points() As PointF = New PointF() {startPoint, New PointF(middleX, startPoint.Y), New PointF(middleX, endPoint.Y), endPoint}
            Link.DrawPath(g, gManager, inputPort, Nothing, points)
            Return CType(IIf(e.X > middleX, RuntimeLinkDirection.Left, RuntimeLinkDirection.Right), RuntimeLinkDirection)
        End Function

        ''' <summary>
        ''' Draws from the mouse to an output port, ending one pixel right of the port. The vertical
        ''' sits at the midpoint but at least 24 pixels right of the port, and the returned
        ''' direction uses the same test as the input version.
        ''' </summary>
        Public Shared Function DrawLink(ByVal sender As Object, ByVal g As Drawing.Graphics, ByVal gManager As GlobalManager, ByVal outputPort As OutputPort, ByVal e As System.Drawing.Point) As RuntimeLinkDirection
            Dim startPoint As New PointF(e.X, e.Y)
            Dim endPoint As New PointF(outputPort.PortLocation.X + 1, outputPort.PortLocation.Y)
            Dim middleX As Integer = CInt(Math.Max(endPoint.X + 24, (startPoint.X + endPoint.X) / 2))
            Dim points() As PointF = New PointF() {startPoint, New PointF(middleX, startPoint.Y), New PointF(middleX, endPoint.Y), endPoint}
            Link.DrawPath(g, gManager, Nothing, outputPort, points)
            Return CType(IIf(e.X > middleX, RuntimeLinkDirection.Left, RuntimeLinkDirection.Right), RuntimeLinkDirection)
        End Function

        ''' <summary>
        ''' Dispatches on TypeIndex; any type other than InputPort is cast to OutputPort.
        ''' </summary>
        Public Shared Function DrawLink(ByVal sender As Object, ByVal g As Drawing.Graphics, ByVal gManager As GlobalManager, ByVal port As Port, ByVal e As System.Drawing.Point) As RuntimeLinkDirection
            If port.TypeIndex = Edit.Enums.ShapeTypes.InputPort Then
                Return Link.DrawLink(sender, g, gManager, CType(port, InputPort), e)
            Else
                Return Link.DrawLink(sender, g, gManager, CType(port, OutputPort), e)
            End If
        End Function

        ''' <summary>
        ''' Draws the cached path built by CreateRegion; nothing here rebuilds it.
        ''' </summary>
        Private Sub PaintPath(ByRef g As Drawing.Graphics, ByRef pen As System.Drawing.Pen, ByRef percent As Single, ByRef paintShadow As Boolean)

            PaintPath(g, pen, percent, paintShadow, Me.m_GraphicsPath)
        End Sub

        ''' <summary>
        ''' Draws the shadowed look only when the zoom percent is at least 0.3 and shadows are on.
        ''' The link pen is drawn offset one pixel down and right, then a one-pixel black line at
        ''' the true position. The transform is undone before the second draw. Otherwise a one-pixel
        ''' pen of the same colour is used, so the pen's own width is ignored.
        ''' </summary>
        Public Shared Sub PaintPath(ByRef g As Drawing.Graphics, ByRef pen As System.Drawing.Pen, ByRef percent As Single, ByRef paintShadow As Boolean, ByRef graphicpath As System.Drawing.Drawing2D.GraphicsPath)
            If percent >= 0.3 AndAlso paintShadow Then
                Using penShadow As New Pen(Color.Black, 1)
                    g.TranslateTransform(1, 1)
                    g.DrawPath(pen, graphicpath)
                    g.TranslateTransform(-1, -1)
                    g.DrawPath(penShadow, graphicpath)
                End Using
            Else
                Using pen1 As New Pen(pen.Color, 1)
                    g.DrawPath(pen1, graphicpath)
                End Using
            End If

        End Sub
        ''' <summary>
        ''' Dont change the region path sequence
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub CreateRegion()
            ' All four derived structures are cleared first, so a one-point path leaves them
            ' empty.
            Me.m_VerticalRegion.MakeEmpty()
            Me.m_HorizontalRegion.MakeEmpty()
            Me.m_Region.MakeEmpty()
            Me.m_RectCollection.Clear()
            Dim i As Integer = Me.m_Path.GetLowerBound(0) + 1
            Dim newRectF As System.Drawing.RectangleF
            For j As Integer = i To Me.m_Path.GetUpperBound(0)
                newRectF = Edit.Formats.PointManager.ConvertRectangleFFromLine(Me.m_Path(j - 1), Me.m_Path(j))
                Me.m_RectCollection.Add(newRectF)
                ' Segments whose X values differ by under a pixel count as vertical. This split
                ' drives IsTouched's horizontal and vertical hit tests.
                If Math.Abs(Me.m_Path(j - 1).X - Me.m_Path(j).X) < 1 Then
                    Me.m_VerticalRegion.Union(newRectF)
                Else
                    Me.m_HorizontalRegion.Union(newRectF)
                End If
            Next
            Me.m_Region.Union(Me.m_VerticalRegion)
            Me.m_Region.Union(Me.m_HorizontalRegion)
            ' The GraphicsPath is rebuilt from the same points, rounded when BlockRounder exceeds
            ' 2. MakeGraphicsPathArc works on a clone, so m_Path itself is not rearranged.
            MakeGraphicsPathArc(Me.m_Path, Me.m_GraphicsPath, Me.m_GlobalManager.BlockRounder > 2)

        End Sub

        ''' <summary>
        ''' Returns one region.Union(New RectangleF(...)) statement per segment as text, using the
        ''' same rectangles CreateRegion adds.
        ''' </summary>
        Public Function PrintCreateRegion() As String
            Dim res As String = String.Empty
            Dim i As Integer = Me.m_Path.GetLowerBound(0) + 1
            Dim newRectF As System.Drawing.RectangleF
            For j As Integer = i To Me.m_Path.GetUpperBound(0)
                newRectF = Edit.Formats.PointManager.ConvertRectangleFFromLine(Me.m_Path(j - 1), Me.m_Path(j))
                ' {0} is the newline, placed after each statement.
                res &= String.Format("region.Union(New RectangleF({1}, {2}, {3}, {4})){0}", System.Environment.NewLine, newRectF.X, newRectF.Y, newRectF.Width, newRectF.Height)
            Next
            Return res
        End Function

        ''' <summary>
        ''' Sets the end X values from the direction of the end segments. When both the first and
        ''' last segments run rightward, the start takes output and the end takes input. When
        ''' neither runs rightward, the start takes input and the end takes output. Mixed directions
        ''' and single-point paths are left as they are. The array is changed in place and returned.
        ''' </summary>
        Public Shared Function GetAdjusteredPath(ByVal path() As Drawing.PointF, ByVal input As Integer, ByVal output As Integer) As Drawing.PointF()

            If path.Length > 1 Then
                If path(0).X < path(1).X AndAlso _
                   path(path.Length - 2).X < path(path.Length - 1).X Then
                    'the link is going forward but the orientation are reversed
                    'the commun information is the X value
                    path(0).X = output
                    path(path.Length - 1).X = input

                ElseIf path(0).X >= path(1).X AndAlso _
                       path(path.Length - 2).X >= path(path.Length - 1).X Then
                    path(0).X = input
                    path(path.Length - 1).X = output
                End If
            End If
            Return path
        End Function

        ''' <summary>
        ''' Derives the end X values from the ports. Input X gets plus 9 when its block's ShapeForm
        ''' is ForwardTag, otherwise plus 1. Output X gets minus 9 when its block is BackwardTag,
        ''' otherwise stays unchanged. Example: an input port at X 200.4 on a ForwardTag block gives
        ''' CInt(209.4) = 209.
        ''' </summary>
        Private Shared Function GetAdjusteredPath(ByVal ps() As Drawing.PointF,
                                                  ByVal inputPort As InputPort,
                                                  ByVal outputPort As OutputPort) As Drawing.PointF()

            If inputPort Is Nothing OrElse _
                outputPort Is Nothing Then
                Return ps
            End If


            Return GetAdjusteredPath(ps,
                                     CInt(inputPort.PortLocation.X + If(inputPort.Parent IsNot Nothing AndAlso inputPort.Parent.ShapeForm = ShapeForm.ForwardTag, LinkDistance - 3, 1)),
                                     CInt(outputPort.PortLocation.X - If(outputPort.Parent IsNot Nothing AndAlso outputPort.Parent.ShapeForm = ShapeForm.BackwardTag, LinkDistance - 3, 0)))


        End Function

#End Region 'Link painting

#Region "Link selecting"
        ''' <summary>
        ''' Hit test against the path's regions. An unrouted link is hit only on its ports' no-path
        ''' handles. On a horizontal segment, the 18 pixels before the input's link location or
        ''' after the output's mark the movable ends; elsewhere the body is reported. Vertical
        ''' segments report the vertical body. Example: with the input LocationForLink.X at 300,
        ''' pointer X 282 to 300 on a horizontal segment gives the input moving side.
        ''' </summary>
        Public Function IsTouched(ByVal e As System.Drawing.Point) As Enums.MouseInShape
            If Me.Path IsNot Nothing Then
                If Me.Path.GetUpperBound(0) = 0 Then
                    If Me.InputPort.IsInNoPathHandle(e) Then
                        ' Both no-path handles report the horizontal body plus the matching
                        ' moving-side bit.
                        Return MouseInShape.InSide Or MouseInShape.HorizontalLinkBody Or MouseInShape.LinkMovingSideInput
                    ElseIf Me.OutputPort.IsInNoPathHandle(e) Then
                        Return MouseInShape.InSide Or MouseInShape.HorizontalLinkBody Or MouseInShape.LinkMovingSideOutput
                    End If
                    Return Enums.MouseInShape.OutSide
                End If
                ' Horizontal is tested first, so a corner covered by both regions reports
                ' horizontal.
                If Me.m_HorizontalRegion.IsVisible(e) Then
                    Dim x As Integer = e.X
                    If x >= (Me.InputPort.LocationForLink.X - 18) Then
                        If x <= Me.InputPort.LocationForLink.X Then
                            Return MouseInShape.InSide Or MouseInShape.HorizontalLinkBody Or MouseInShape.LinkMovingSideInput
                        End If
                    End If
                    If x >= Me.OutputPort.LocationForLink.X Then
                        If x <= (Me.OutputPort.LocationForLink.X + 18) Then
                            Return MouseInShape.InSide Or MouseInShape.HorizontalLinkBody Or MouseInShape.LinkMovingSideOutput
                        End If
                    End If
                    Return MouseInShape.InSide Or MouseInShape.HorizontalLinkBody
                ElseIf Me.m_VerticalRegion.IsVisible(e) Then
                    Return MouseInShape.InSide Or MouseInShape.VerticalLinkBody
                End If

            End If
            Return Enums.MouseInShape.OutSide

        End Function
        ''' <summary>
        ''' Determines whether link path IntersectWith the specified rectangle.
        ''' </summary>
        ''' <param name="rect">The rectangle.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>

        Public Function IntersectWith(ByVal rect As Drawing.Rectangle) As Boolean

            ' Routed links test the combined region; unrouted ones test their two ports instead.
            If Me.Path IsNot Nothing Then
                If Me.Path.GetUpperBound(0) > 0 Then
                    Return Me.m_Region.IsVisible(rect)

                Else
                    Return Me.InputPort.IsVisible(rect) OrElse Me.OutputPort.IsVisible(rect)
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns True for the first shape whose bounds touch the route; an unrouted link returns
        ''' False.
        ''' </summary>
        Public Function IntersectWith(ByVal shapes As ShapeCollection) As Boolean

            If Me.Path IsNot Nothing AndAlso Me.Path.GetUpperBound(0) > 0 Then
                For Each shape As Shape In shapes
                    ' Uses each shape's bounds rectangle, not its outline.
                    If Me.m_Region.IsVisible(shape.GetBounds) Then
                        Return True
                    End If
                Next
            End If
            Return False

        End Function
        ''' <summary>
        ''' True when the path's start is within 6 pixels of the input port and its end within 6
        ''' pixels of the output port, by DistancePoint. Path must not be Nothing.
        ''' </summary>
        Public Function IsTerminusMatch() As Boolean
            Dim shN As Integer = Me.Path.GetUpperBound(0)
            Return Edit.Formats.PointManager.DistancePoint(Me.Path(0), Me.m_InputPort.PortLocation) <= 6 AndAlso Edit.Formats.PointManager.DistancePoint(m_Path(shN), Me.m_OutputPort.PortLocation) <= 6
        End Function
        ''' <summary>
        ''' Tests the segment rectangles one by one. An unrouted link has none, so it returns False.
        ''' </summary>
        Public Function IntersectWith(ByVal region As Region) As Boolean
            For Each rect As System.Drawing.RectangleF In Me.m_RectCollection

                If region.IsVisible(rect) Then
                    Return True
                End If

            Next
            Return False
        End Function
#End Region 'Link selecting

#Region "Path validation"
#Region "PrintPath"
        ''' <summary>
        ''' Logs the points as comma-separated text at debug level; Nothing or a single point logs
        ''' nothing.
        ''' </summary>
        Private Sub PrintPath(ByVal value() As System.Drawing.PointF)
            If value Is Nothing OrElse value.GetUpperBound(0) <= 0 Then
                Return
            End If

            Dim ptr As System.Drawing.PointF = value(0)


            Dim s As String = ptr.ToString
            For i As Integer = 1 To value.GetUpperBound(0)

                ptr = value(i)
                s &= ", " & ptr.ToString
            Next
            Me.Logger.Debug("Path: " & s)


        End Sub
#End Region 'PrintPath

#Region "Path functions"

        ''' <summary>
        ''' Checks that consecutive points move along one axis with up to 4 pixels of drift, looser
        ''' than IsPathValid's one pixel. Zero or one point passes.
        ''' </summary>
        Private Function IsPathSquared(ByVal value() As Drawing.PointF)

            If value.Length <= 1 Then
                Return True
            End If

            For i As Integer = 0 To value.Length - 2
                If Math.Abs(value(i).X - value(i + 1).X) > 4 AndAlso _
                   Math.Abs(value(i).Y - value(i + 1).Y) > 4 Then
                    Return False
                End If
            Next
            Return True

        End Function

        ''' <summary>
        ''' Corner size: the shorter Manhattan length of the two segments meeting at pm, capped at
        ''' defaultLength and, below the cap, rounded down to even. With default 8: segments of 7
        ''' and 20 give 6, 30 and 20 give 8, and 1 and 5 give 0, which MakeGraphicsPathArc treats as
        ''' no arc.
        ''' </summary>
        Private Shared Function GetArcLength(ByVal ps As Drawing.PointF, ByVal pm As Drawing.PointF, ByVal pe As Drawing.PointF, ByVal defaultLength As Integer) As Integer
            Dim startLength As Integer = CInt(Math.Abs(ps.X - pm.X) + Math.Abs(ps.Y - pm.Y))
            Dim endLength As Integer = CInt(Math.Abs(pe.X - pm.X) + Math.Abs(pe.Y - pm.Y))
            startLength = CInt(IIf(startLength < endLength, startLength, endLength))
            If startLength > defaultLength Then
                Return defaultLength
            Else
                Return CInt(startLength - IIf(startLength Mod 2 > 0, 1, 0))
            End If
        End Function

        ''' <summary>
        ''' Classifies a segment after CInt rounds both offsets. An axis-aligned segment is Valid. A
        ''' diagonal wider than tall is YNearerSnapValue; otherwise it is XNearerSnapValue. Example:
        ''' (0,0)–(10,3) gives YNearerSnapValue and (0,0)–(3,20) gives XNearerSnapValue.
        ''' </summary>
        Private Shared Function GetLineStatus(ByVal p1 As Drawing.PointF, ByVal p2 As Drawing.PointF) As LineStatus
            Dim dX As Integer = CInt(Math.Abs(p1.X - p2.X))
            Dim dY As Integer = CInt(Math.Abs(p1.Y - p2.Y))
            ' Offsets under 0.5 round to zero, so nearly straight segments stay Valid.
            If dX > 0 And dY > 0 Then
                Return CType(IIf(dX > dY, LineStatus.YNearerSnapValue, LineStatus.XNearerSnapValue), LineStatus)
            Else
                Return LineStatus.Valid
            End If
        End Function

        ''' <summary>
        ''' Straightens diagonal end segments before drawing. First it pulls one end X left by a
        ''' pixel: the last point when the path starts rightward, otherwise the first. A mostly
        ''' vertical end segment gets a new corner point; a mostly horizontal one has its inner
        ''' point's Y snapped to the end row. Example: (0,0)–(3,20) becomes (0,0), (2,0), (2,20). At
        ''' least two points are needed; MakeGraphicsPathArc passes a clone.
        ''' </summary>
        Private Shared Function ArrangePath(ByVal ps() As Drawing.PointF) As Drawing.PointF()
            Dim maxIndex As Integer = ps.GetUpperBound(0)
            Dim startStatus, endStatus As LineStatus
            Dim newUpperBound As Integer
            Dim result() As Drawing.PointF

            ' The direction of the first segment decides which end gets the one-pixel pull.
            If ps(0).X < ps(1).X Then
                ps(maxIndex).X -= 1
            Else
                ps(0).X -= 1
            End If

            startStatus = GetLineStatus(ps(0), ps(1))
            endStatus = LineStatus.Valid
            If maxIndex > 1 Then
                endStatus = GetLineStatus(ps(maxIndex), ps(maxIndex - 1))
            End If

            If startStatus <> LineStatus.Valid OrElse endStatus <> LineStatus.Valid Then
                ' One extra slot per XNearerSnapValue end; YNearerSnapValue on its own keeps the
                ' length and reuses ps.
                newUpperBound = CInt(maxIndex + IIf(startStatus = LineStatus.XNearerSnapValue, 1, 0) + IIf(endStatus = LineStatus.XNearerSnapValue, 1, 0))
                ReDim result(newUpperBound)
                Select Case newUpperBound
                    Case maxIndex
                        result = ps
                    Case maxIndex + 1
                        result = Nothing
                        ReDim result(newUpperBound)
                        ' Inner points shift by one when the start gains a corner; otherwise they
                        ' stay put and the new end corner takes the slot before the last.
                        If startStatus = LineStatus.XNearerSnapValue Then
                            For i As Integer = 1 To maxIndex - 1
                                result(i + 1) = ps(i)
                            Next
                        Else
                            For i As Integer = 1 To maxIndex - 1
                                result(i) = ps(i)
                            Next
                        End If
                    Case maxIndex + 2
                        result = Nothing
                        ReDim result(newUpperBound)
                        For i As Integer = 1 To maxIndex - 1
                            result(i + 1) = ps(i)
                        Next
                End Select

                ' The ends are copied unchanged, and the inner corners are set below.
                result(0) = ps(0)
                result(newUpperBound) = ps(maxIndex)

                Select Case startStatus
                    Case LineStatus.XNearerSnapValue
                        ' New corner on the start row, under the next point's column.
                        result(1).Y = result(0).Y
                        result(1).X = result(2).X
                    Case LineStatus.YNearerSnapValue
                        result(1).Y = result(0).Y
                End Select

                Select Case endStatus
                    Case LineStatus.XNearerSnapValue
                        ' Mirror for the end: a corner on the end row, under the previous point's
                        ' column.
                        result(newUpperBound - 1).Y = result(newUpperBound).Y
                        result(newUpperBound - 1).X = result(newUpperBound - 2).X
                    Case LineStatus.YNearerSnapValue
                        result(newUpperBound - 1).Y = result(newUpperBound).Y
                End Select

                ps = result
            End If
            Return ps
        End Function

        ''' <summary>
        ''' Rebuilds path from points: it resets first and adds nothing for fewer than two points.
        ''' With rounding and at least three points it walks each corner. It draws a line to
        ''' halfArcLen before the corner, adds a 90-degree arc of side arcLen chosen by
        ''' GetDirection, and continues halfArcLen after it. Straight runs, reversals and short
        ''' corners become plain lines, with duplicate points skipped. Without rounding it adds
        ''' straight lines.
        ''' </summary>
        Friend Shared Sub MakeGraphicsPathArc(ByVal points() As Drawing.PointF, ByVal path As Drawing2D.GraphicsPath, ByVal roundCorner As Boolean)
            path.Reset()

            If points Is Nothing OrElse points.GetUpperBound(0) < 1 Then
                Exit Sub
            End If

            Dim oldPoint As Drawing.PointF
            Dim arcLen As Integer
            Dim halfArcLen As Integer

            ' orging the path to connect with the left and rigreater in out port
            points = Link.ArrangePath(CType(points.Clone(), Drawing.PointF()))
            ' Indexes below refer to the arranged clone, which may hold one or two more points
            ' than the caller's array.
            Dim maxIndex As Integer = points.GetUpperBound(0)
            ' Rounding needs a middle point, so two-point paths fall through to straight lines.
            If roundCorner AndAlso maxIndex > 1 Then
                'make the line when the shape form is door
                'there is less one points in the path
                Dim currentPoint As Drawing.PointF = points(0)
                Dim pRef As PointF
                For i As Integer = 2 To maxIndex
                    oldPoint = points(i - 2)
                    pRef = points(i - 1)
                    Dim p As Drawing.PointF = points(i)
                    arcLen = Link.GetArcLength(oldPoint, pRef, p, 8)
                    ' An arcLen of 0, from a segment of length 0 or 1, means no arc.
                    If arcLen > 1 Then

                        halfArcLen = arcLen \ 2
                        ' Example: going from (0,0) to (-20,0) and then to (-20,-20) is EstNorth.
                        ' With arcLen 8 the line stops at (-16,0), the arc sits in the 8-pixel
                        ' square at (-20,-8), and drawing resumes at (-20,-4).
                        Select Case GetDirection(oldPoint, pRef, p)
                            Case Directions.EstNorth
                                Dim arcRec As New Drawing.RectangleF(Point.Round(New PointF(pRef.X, pRef.Y - arcLen)), New Size(arcLen, arcLen))

                                path.AddLine(currentPoint, New PointF((pRef.X + halfArcLen), pRef.Y))
                                path.AddArc(arcRec, 90, 90)
                                currentPoint = New PointF(pRef.X, pRef.Y - halfArcLen)

                            Case Directions.EstSouth
                                Dim arcRec As New Drawing.RectangleF(Point.Round(New PointF(pRef.X, pRef.Y)), New Size(arcLen, arcLen))
                                path.AddLine(currentPoint, New PointF((pRef.X + halfArcLen), pRef.Y))
                                path.AddArc(arcRec, 270, -90)
                                currentPoint = New PointF(pRef.X, pRef.Y + halfArcLen)
                            Case Directions.NorthEst
                                Dim arcRec As New Drawing.RectangleF(Point.Round(New PointF(pRef.X, pRef.Y - arcLen)), New Size(arcLen, arcLen))

                                path.AddLine(currentPoint, New PointF(pRef.X, (pRef.Y - halfArcLen)))
                                path.AddArc(arcRec, 180, -90)
                                currentPoint = New PointF(pRef.X + halfArcLen, pRef.Y)
                            Case Directions.NorthWest
                                Dim arcRec As New Drawing.RectangleF(Point.Round(New PointF(pRef.X - arcLen, pRef.Y - arcLen)), New Size(arcLen, arcLen))

                                path.AddLine(currentPoint, New PointF(pRef.X, (pRef.Y - halfArcLen)))
                                path.AddArc(arcRec, 0, 90)
                                currentPoint = New PointF(pRef.X - halfArcLen, pRef.Y)
                            Case Directions.SouthEst
                                Dim arcRec As New Drawing.RectangleF(Point.Round(New PointF(pRef.X, pRef.Y)), New Size(arcLen, arcLen))
                                path.AddLine(currentPoint, New PointF(pRef.X, (pRef.Y + halfArcLen)))
                                path.AddArc(arcRec, 180, 90)
                                currentPoint = New PointF(pRef.X + halfArcLen, pRef.Y)
                            Case Directions.SouthWest
                                Dim arcRec As New Drawing.RectangleF(Point.Round(New PointF(pRef.X - arcLen, pRef.Y)), New Size(arcLen, arcLen))
                                path.AddLine(currentPoint, New PointF(pRef.X, (pRef.Y + halfArcLen)))
                                path.AddArc(arcRec, 0, -90)
                                currentPoint = New PointF(pRef.X - halfArcLen, pRef.Y)
                            Case Directions.WestNorth
                                Dim arcRec As New Drawing.RectangleF(Point.Round(New PointF(pRef.X - arcLen, pRef.Y - arcLen)), New Size(arcLen, arcLen))
                                path.AddLine(currentPoint, New PointF((pRef.X - halfArcLen), pRef.Y))
                                path.AddArc(arcRec, 90, -90)
                                currentPoint = New PointF(pRef.X, pRef.Y - halfArcLen)
                            Case Directions.WestSouth
                                Dim arcRec As New Drawing.RectangleF(Point.Round(New PointF(pRef.X - arcLen, pRef.Y)), New Size(arcLen, arcLen))
                                path.AddLine(currentPoint, New PointF((pRef.X - halfArcLen), pRef.Y))
                                path.AddArc(arcRec, 270, 90)
                                currentPoint = New PointF(pRef.X, pRef.Y + halfArcLen)

                            Case Else
                                ' For straight or invalid corners, a duplicate of the previous
                                ' point is skipped; otherwise a line is drawn to the corner.
                                If oldPoint.Equals(pRef) Then
                                    Continue For
                                End If
                                path.AddLine(currentPoint, pRef)
                                currentPoint = pRef

                        End Select
                    Else
                        If oldPoint.Equals(pRef) = False Then
                            path.AddLine(currentPoint, pRef)
                            currentPoint = pRef

                        End If
                    End If


                Next
                ' Closes with a line from the last resume point to the final point.
                path.AddLine(currentPoint, points(points.GetUpperBound(0)))
                Exit Sub


            ElseIf maxIndex >= 1 Then

                ' Plain polyline for two points or when rounding is off.
                For i As Integer = points.GetLowerBound(0) + 1 To points.GetUpperBound(0)
                    path.AddLine(points(i - 1), points(i))
                Next
                Exit Sub
            End If
        End Sub

        ''' <summary>
        ''' Classifies the turn at pm from two rounded vectors, with up meaning negative Y. A
        ''' leftward first leg followed by up, down or further left gives EstNorth, EstSouth or
        ''' EstWest. A rightward leg gives WestNorth, WestSouth or WestEst. An upward leg gives
        ''' SouthWest, SouthEst or SouthNorth. A downward leg gives NorthWest, NorthEst or
        ''' NorthSouth. Diagonals, reversals and zero-length legs give NoValid. Example: (0,0),
        ''' (-20,0), (-20,-20) is EstNorth.
        ''' </summary>
        Friend Shared Function GetDirection(ByVal ps As Drawing.PointF, ByVal pm As Drawing.PointF, ByVal pe As Drawing.PointF) As Enums.Directions
            Dim vs As New Point(CInt(pm.X - ps.X), CInt(pm.Y - ps.Y))
            Dim ve As New Point(CInt(pe.X - pm.X), CInt(pe.Y - pm.Y))

            Select Case vs.X
                Case Is < 0

                    If vs.Y <> 0 Then

                    ElseIf ve.Y < 0 Then
                        'vecteur End
                        If ve.X <> 0 Then

                        Else
                            Return Enums.Directions.EstNorth

                        End If

                    ElseIf ve.Y > 0 Then
                        'vecteur End
                        If ve.X <> 0 Then

                        Else
                            Return Enums.Directions.EstSouth

                        End If

                    ElseIf ve.X >= 0 Then

                    Else
                        Return Enums.Directions.EstWest

                    End If
                Case Is > 0
                    If vs.Y <> 0 Then

                    ElseIf ve.Y < 0 Then
                        'vecteur End
                        If ve.X <> 0 Then

                        Else
                            Return Enums.Directions.WestNorth

                        End If

                    ElseIf ve.Y > 0 Then
                        'vecteur End
                        If ve.X <> 0 Then

                        Else
                            Return Enums.Directions.WestSouth

                        End If

                    ElseIf ve.X <= 0 Then

                    Else
                        Return Enums.Directions.WestEst

                    End If

                Case Else
                    If vs.Y < 0 Then
                        Select Case ve.X
                            Case Is < 0
                                If ve.Y <> 0 Then

                                Else
                                    Return Enums.Directions.SouthWest

                                End If
                            Case Is > 0
                                If ve.Y <> 0 Then

                                Else
                                    Return Enums.Directions.SouthEst

                                End If

                            Case Else
                                If ve.Y >= 0 Then

                                Else
                                    Return Enums.Directions.SouthNorth

                                End If
                        End Select
                    ElseIf vs.Y > 0 Then
                        Select Case ve.X
                            Case Is < 0
                                If ve.Y <> 0 Then

                                Else
                                    Return Enums.Directions.NorthWest

                                End If
                            Case Is > 0
                                If ve.Y <> 0 Then

                                Else
                                    Return Enums.Directions.NorthEst

                                End If

                            Case Else
                                If ve.Y > 0 Then
                                    Return Enums.Directions.NorthSouth

                                End If

                        End Select
                    End If
            End Select
            Return Enums.Directions.NoValid

        End Function
        ''' <summary>
        ''' Plain polyline with no arranging or rounding; Nothing gives an empty path. The caller
        ''' owns the returned GraphicsPath.
        ''' </summary>
        Friend Shared Function MakeGraphicsPath(ByVal points() As Drawing.PointF) As Drawing2D.GraphicsPath
            Dim result As New Drawing2D.GraphicsPath()
            If points Is Nothing Then
                Return result
            End If
            Dim i As Integer
            For i = points.GetLowerBound(0) + 1 To points.GetUpperBound(0)
                result.AddLine(points(i - 1), points(i))

            Next
            Return result
        End Function

        ''' <summary>
        ''' Called by DrawPath. MinimizeMiddlePoint receives the caller's array before a temporary
        ''' path is built and then disposed. Pens wider than one pixel draw an optional offset copy,
        ''' then a one-pixel black line at the true position; thinner pens draw the path directly.
        ''' </summary>
        Private Shared Sub PaintPoints(ByVal g As Drawing.Graphics, ByVal points() As Drawing.PointF, ByVal pen As Pen, ByVal drawShadow As Boolean, ByVal roundcorner As Boolean)
            Edit.Links.LinkManager.MinimizeMiddlePoint(points)
            Using path As New Drawing2D.GraphicsPath()
                Link.MakeGraphicsPathArc(points, path, roundcorner)
                Using shadow2 As New Pen(Color.Black, 1)
                    If pen.Width > 1 Then
                        If drawShadow Then
                            g.TranslateTransform(1, 1)
                            g.DrawPath(pen, path)
                            g.TranslateTransform(-1, -1)

                        End If
                        g.DrawPath(shadow2, path)
                    Else
                        g.DrawPath(pen, path)
                    End If

                End Using
            End Using

        End Sub
#End Region 'Path functions
#End Region 'Path validation


        ''' <summary>
        ''' Describes the link by its output and input ports. It adds "No connection" when the input
        ''' port's IndexPath is Nothing or has one element. Without both ports, the default object
        ''' text is returned.
        ''' </summary>
        Public Overrides Function ToString() As String
            If Me.OutputPort IsNot Nothing AndAlso Me.InputPort IsNot Nothing Then
                Dim s As String = String.Empty
                If Me.InputPort.IndexPath Is Nothing OrElse Me.InputPort.IndexPath.Length = 1 Then
                    s = "No connection"
                End If
                Return String.Format("Output {0} - Input {1} : {2}", Me.OutputPort.ToString, Me.InputPort.ToString, s)
            End If
            Return MyBase.ToString()
        End Function

        ''' <summary>
        ''' Result of GetLineStatus. Valid is an axis-aligned segment. XNearerSnapValue is a
        ''' diagonal that ArrangePath handles by adding a corner point. YNearerSnapValue is one it
        ''' handles by snapping the inner point's Y.
        ''' </summary>
        Private Enum LineStatus
            Valid
            XNearerSnapValue
            YNearerSnapValue
        End Enum
    End Class

End Namespace
