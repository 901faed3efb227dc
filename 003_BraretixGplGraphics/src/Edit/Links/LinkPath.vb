Imports RALNEZO.Gpl.Model
Imports Braretix.Gpl.Graphics.Edit
Imports Braretix.Gpl.Graphics.Edit.Formats
Imports Braretix.Gpl.Graphics.Utils
Imports NLog

Namespace Edit.Links
  Public Class LinkPath

    Protected Property Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Link)

    Private m_Type As PathType
    ''' <summary>
    ''' Index(0) holds the smaller coordinate for horizontal and vertical paths. The array itself is
    ''' exposed through Index, so points can change without SetPoints.
    ''' </summary>
    Private ReadOnly m_Index(0 To 1) As Point
    Private m_Point As PointF

    Private m_Parent As LinkPath                                                    ' the parent path
    Private m_Key As Int64
    Private ReadOnly m_CrossingPoints As New List(Of OutputLinkManager.Couple)      ' intersection points between perpendicular paths
    Private m_Rectangle As RectangleF
    Private m_Length As Integer

    Private m_OutputLinkManager As OutputLinkManager

    ''' <summary>
    ''' One slot per side, indexed by direction, so a parent holds at most one child in each
    ''' direction.
    ''' </summary>
    Private ReadOnly m_Child(0 To 3) As LinkPath
    Private m_Direction As Enums.Sides = Enums.Sides.Left
    Private m_Registered As Boolean = False

    Private m_ShouldntRemoved As Boolean = False

    Private m_Level As Integer                                                      ' the level in the constructed tree

    Private m_RecusiveCallCount As Integer

    Public Property RecusiveCallCount As Integer
      Get
        Return m_RecusiveCallCount
      End Get
      Set(ByVal value As Integer)
        m_RecusiveCallCount = value
      End Set
    End Property

    Public Property Level As Integer
      Get
        Return m_Level
      End Get
      Set(ByVal value As Integer)
        m_Level = value
      End Set
    End Property

    Public Property ShouldntRemoved As Boolean
      Get
        Return m_ShouldntRemoved
      End Get
      Set(value As Boolean)
        m_ShouldntRemoved = value
      End Set
    End Property

    Public ReadOnly Property Children As LinkPath()
      Get
        Return m_Child
      End Get
    End Property

    Public Property Registered As Boolean
      Get
        Return m_Registered
      End Get
      Private Set(ByVal value As Boolean)
        m_Registered = value
      End Set
    End Property


    Public Property Direction As Enums.Sides
      Get
        Return m_Direction
      End Get
      Set(ByVal value As Enums.Sides)
        m_Direction = value
      End Set
    End Property

    Default Public Property Child(ByVal index As Enums.Sides) As LinkPath
      Get
        Return m_Child(index)
      End Get
      Set(value As LinkPath)
        m_Child(index) = value
      End Set
    End Property

    ''' <summary>The child path on a side (the same as Child).</summary>
    Public Property Item(ByVal index As Enums.Sides) As LinkPath
      Get
        Return m_Child(index)
      End Get
      Set(value As LinkPath)
        m_Child(index) = value
      End Set
    End Property

    Public Property OutputLinkManager As OutputLinkManager
      Get
        Return m_OutputLinkManager
      End Get
      Friend Set(ByVal value As OutputLinkManager)
        m_OutputLinkManager = value
      End Set
    End Property

    Public Property Rectangle As RectangleF
      Get
        Return m_Rectangle
      End Get
      Set(value As RectangleF)
        ' Not implemented due to a link path is a geometrical shape.
      End Set
    End Property


    ''' <summary>
    ''' The Length of a path which is always a computed value. 
    '''  e.g if index(0)= (x0, y0) and index(1)=(x1, y1) then m_length=x1-x0 for horizontal and =y1-y0 for vertical
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Length As Integer
      Get
        Return m_Length
      End Get
      Private Set(value As Integer)
        m_Length = value
      End Set
    End Property


    Friend ReadOnly Property CrossingPoints As List(Of OutputLinkManager.Couple)
      Get
        Return m_CrossingPoints
      End Get
    End Property

    ''' <summary>
    ''' The path type either Type.Horizontal or Type.Vertical
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Type As PathType
      Get
        Return m_Type
      End Get
      Private Set(ByVal value As PathType)
        m_Type = value
      End Set
    End Property


    ''' <summary>
    ''' The members of an 2 points array needed to build the contour of a path
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Index As Point()
      Get
        Return m_Index
      End Get
    End Property

    ''' <summary>
    ''' The parent path which is theoretically a path except that the Root path does not answer to this description
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Parent As LinkPath
      Get
        Return m_Parent
      End Get
      Set(value As LinkPath)
        m_Parent = value
      End Set
    End Property


    Public Property Key As Int64
      Get
        Return m_Key
      End Get
      Protected Friend Set(value As Int64)
        m_Key = value
      End Set
    End Property

    Public Property Point As PointF
      Get
        Return m_Point
      End Get
      Set(value As PointF)
        m_Point = value
      End Set
    End Property


    ''' <summary>
    ''' For equal points the Point type is replaced by the axis of direction. A zero-length segment
    ''' then still gets a side and can be registered, since Register skips Point paths.
    ''' </summary>
    Public Sub New(outputLinkManager As OutputLinkManager, ByVal p1 As Point, ByVal p2 As Point, ByVal isRoot As Boolean, ByVal direction As Enums.Sides)
      Me.New(outputLinkManager, p1, p2, isRoot)
      If p1 = p2 Then
        Me.Direction = direction
        Select Case direction
          Case Enums.Sides.Left, Enums.Sides.Right
            Type = PathType.Horizontal
          Case Else
            Type = PathType.Vertical
        End Select
      End If
    End Sub

    ''' <summary>
    ''' Type is fixed before SetPoints, because SetPoints orders and measures by Type. With integer
    ''' coordinates the 0.5 tests mean exact equality, and equal points make a Point.
    ''' </summary>
    Public Sub New(outputLinkManager As OutputLinkManager, ByVal p1 As Point, ByVal p2 As Point, ByVal isRoot As Boolean)
      Me.OutputLinkManager = outputLinkManager
      If Math.Abs(p1.X - p2.X) < 0.5 Then
        If Math.Abs(p1.Y - p2.Y) > 0 Then
          Type = PathType.Vertical
        Else
          Type = PathType.Point
        End If
      ElseIf Math.Abs(p1.Y - p2.Y) < 0.5 Then
        Type = PathType.Horizontal
      Else
        Type = PathType.Diagonal
      End If
      SetPoints(p1, p2, True)
    End Sub

    ''' <summary>
    ''' For horizontal and vertical paths the points are ordered so Index(0) holds the smaller
    ''' coordinate, whatever order they arrive in. Direction records the arrival order only when
    ''' setDirection is True. Example: horizontal p1=(9,3) and p2=(4,3) give Index (4,3),(9,3),
    ''' Direction Left and Length 5. Point and diagonal paths keep the given order, and their Length
    ''' is not changed.
    ''' </summary>
    Public Function SetPoints(ByVal p1 As Point, ByVal p2 As Point, ByVal setDirection As Boolean) As Rectangle
      Select Case Type
        Case PathType.Horizontal
          If p1.X < p2.X Then
            Index(0) = p1
            Index(1) = p2
            Direction = CType(IIf(setDirection, Enums.Sides.Right, Direction), Enums.Sides)
          Else
            Index(0) = p2
            Index(1) = p1
            Direction = CType(IIf(setDirection, Enums.Sides.Left, Direction), Enums.Sides)
          End If
          Length = Index(1).X - Index(0).X
        Case PathType.Vertical
          If p1.Y < p2.Y Then
            Index(0) = p1
            Index(1) = p2
            Direction = CType(IIf(setDirection, Enums.Sides.Bottom, Direction), Enums.Sides)
          Else
            Index(0) = p2
            Index(1) = p1
            Direction = CType(IIf(setDirection, Enums.Sides.Top, Direction), Enums.Sides)
          End If
          Length = Index(1).Y - Index(0).Y
        Case Else
          Index(0) = p1
          Index(1) = p2
      End Select
      m_Rectangle = PointManager.ConvertRectangleFFromLine(Index(0), Index(1), 0.3F)
    End Function

    ''' <summary>
    ''' Any positive value allocates with OutputLinkManager.OccupiedValue, not the value itself.
    ''' Zero or negative frees. The call recurses into every child.
    ''' </summary>
    Public Sub SetAvailability(ByVal value As Integer)
      If value > 0 Then
        Allocate()
      Else
        Free()
      End If

      For i As Enums.Sides = Enums.Sides.Top To Enums.Sides.Bottom
        If HasChild(i) Then
          Child(i).SetAvailability(value)
        End If
      Next
    End Sub

    ''' <summary>
    ''' Only a leaf is removed. The walk climbs while each parent is left childless and stops below
    ''' Root. Unlike Remove, it frees grid cells for this path and its subtree.
    ''' </summary>
    Public Sub RemoveLink()
      If Not HasChild() Then
        Unregister()
        SetAvailability(0)
        If Parent IsNot Nothing AndAlso Parent IsNot OutputLinkManager.Root Then
          Parent.RemoveLink()
        End If
      End If
    End Sub

    ''' <summary>
    ''' returns the path length of a path and all it's ancestors (paths that link this path to the root)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPathLength() As Integer
      ' Each change between horizontal and vertical adds 10, so a bend weighs like ten cells.
      ' Example: a horizontal of length 6 under a vertical of length 4 that sits under Root gives
      ' 6 + 4 + 10 = 20. Every ancestor must be linked up to Root.
      Dim result As Integer
      If Parent Is OutputLinkManager.Root Then
        result = Length
      ElseIf Type <> Parent.Type Then
        result = Length + Parent.GetPathLength() + 10
      Else
        result = Length + Parent.GetPathLength()
      End If
      Return result
    End Function

    Public Function IsPathStartsWith(ByVal p As PointF) As Boolean
      Dim startIndex As PointF = GetStartIndexByDirection()
      Return (Math.Abs(p.X - startIndex.X) < 1.0 AndAlso Math.Abs(p.Y - startIndex.Y) < 1.0)

    End Function

    Public Function IsPathEndsWith(ByVal p As PointF) As Boolean
      Dim endIndex As PointF = GetEndIndexByDirection()
      Return (Math.Abs(p.X - endIndex.X) < 1.0 AndAlso Math.Abs(p.Y - endIndex.Y) < 1.0)

    End Function

    ''' <summary>
    ''' Both end points are excluded. The perpendicular test allows under one cell off the line.
    ''' </summary>
    Public Function IsPointInLine(ByVal p As PointF) As Boolean
      If Type = PathType.Horizontal Then
        Return (Math.Abs(p.Y - Index(0).Y) < 1.0 AndAlso (p.X < Index(1).X AndAlso p.X > Index(0).X))
      Else
        Return (Math.Abs(p.X - Index(0).X) < 1.0 AndAlso (p.Y < Index(1).Y AndAlso p.Y > Index(0).Y))
      End If
    End Function

    ''' <summary>
    ''' Both end points are included.
    ''' </summary>
    Public Function IsPointTouched(ByVal p As Point) As Boolean
      If Type = PathType.Horizontal Then
        Return (Math.Abs(p.Y - Index(0).Y) < 1 AndAlso p.X <= Index(1).X AndAlso Not p.X < Index(0).X)
      Else
        Return (Math.Abs(p.X - Index(0).X) < 1 AndAlso p.Y <= Index(1).Y AndAlso Not p.Y < Index(0).Y)
      End If
    End Function


    Public Function GetEndIndexByDirection() As Point
      Select Case Direction
        Case Enums.Sides.Left, Enums.Sides.Top
          Return Index(0)
      End Select
      Return Index(1)
    End Function

    ''' <summary>
    ''' Left and Top paths run from Index(1) to Index(0), because SetPoints stores the smaller
    ''' coordinate in Index(0). The other directions run from Index(0) to Index(1).
    ''' </summary>
    Public Function GetStartIndexByDirection() As Point
      Select Case Direction
        Case Enums.Sides.Left, Enums.Sides.Top
          Return Index(1)
      End Select
      Return Index(0)
    End Function


    ''' <summary>
    ''' Connects path to the present tree by one of the following ways that depends on having the same directions or dual directions and the same length:
    '''   parallel paths: with the same length  
    '''   perpendicular paths  with the same length or one of which has a length less than other
    ''' In all other cases the path is added to the tree.
    ''' Each time a path is added, either its direct or indirect intersection with the other paths is evaluated to delete the corresponding points in the allowed directions .
    ''' </summary>
    ''' <param name="path"></param>
    ''' <param name="testCrossingPoint">Evaluate the intersection points for the present path </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AddPath(ByVal path As LinkPath, ByVal testCrossingPoint As Boolean) As LinkPath
      Dim result As LinkPath

      Select Case path.Direction
        ' The first case matches a path in this same direction with the same start. Shorter splits
        ' this path, equal already exists, and longer is trimmed to begin at this path's end and
        ' passed on as a child.
        Case Direction                                              ' Parallel paths
          If GetStartIndexByDirection().Equals(path.GetStartIndexByDirection()) Then
            Select Case path.Length
              Case Is < Length
                Return Insert(path, path.Direction)
              Case Length
                Return Me
              Case Else
                path.SetPoints(GetEndIndexByDirection(), path.GetEndIndexByDirection(), False)
            End Select
          End If
        ' An opposite direction runs back over this path. A shorter path cuts this one at the new
        ' path's end, with tmp keeping the untouched part. Equal length collapses onto Parent.
        ' Longer is trimmed to start at this path's start and retried at Parent. Root is kept out
        ' of this case.
        Case GetDualDirection()                                      ' Dual direction
          If Me IsNot OutputLinkManager.Root Then
            path.Unregister()
            Select Case path.Length
              Case Is < Length
                Dim tmp As LinkPath = New LinkPath(OutputLinkManager, GetStartIndexByDirection(), path.GetEndIndexByDirection(), False)
                SetPoints(path.Index(0), path.Index(1), False)
                tmp.Register(Parent)
                Register(tmp)
                Return tmp
              Case Length
                Return Parent
              Case Else
                path.SetPoints(GetStartIndexByDirection(), path.GetEndIndexByDirection(), False)
                Return Parent.AddPath(path, testCrossingPoint)
            End Select
          End If
        Case Else
      End Select

      ' A parent holds one child per direction. An occupied slot passes the path down; otherwise
      ' it is attached here and, if asked, checked for crossings.
      If HasChild(path.Direction) Then
        result = Child(path.Direction).AddPath(path, testCrossingPoint)
      Else
        path.Register(Me)
        If testCrossingPoint AndAlso OutputLinkManager.IsCrossingPath(path, Me) Then
          result = RemoveCrossingPoints(path, OutputLinkManager.CrossingPaths)
        Else
          result = path
        End If
      End If

      Return result
    End Function

    ''' <summary>
    ''' Two contigues paths p and p' that are registered in the tree are considered to be crossing if one of the paths  e.g  p have an intersection point with an other path p1' that belongs to the opposite branch 
    ''' (The notion of opposite branch has no sense only if p1' is directly related to p through the perpendicular branch). It is left to be detailed.
    '''  (p is not yet registered in the tree while p' is already existing in the tree).
    ''' Under this assumption and depending on particular cases (touching or crossing, intermediary points or terminal points, places) «RemoveCrossingPath handles the following situations»
    '''    call Me= path (LinkPath), param = p (LinkPath), p(LinkPath, Registered) p' (Couple) 
    ''' Definition:
    '''   – a Coupled item is a LinkPath and an intersection point between the Path of the coupled item and the dual path.
    '''   - point to be hidden is an intersection point between an incoming path and a set of coupled items. It is one of the coupled items that doesn’t touch the terminus of the incoming path. 
    '''     It is “to be” in the sense that it is not processed yet. It was not removed previously
    ''' processing the removing of crossing points consists of two fold:
    '''     - deleting given points from the set of coupled items,
    '''     - updating the crossing path p1' of the deleted coupled item according to new contexts. 
    ''' In all other cases the path is connected directly to the tree
    ''' </summary>
    ''' <param name="path">Incoming path</param>
    ''' <param name="points">A set of couples. A couple is a point that represents an intersection point between a path and another path that is dual to the incoming path</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function RemoveCrossingPoints(ByRef path As LinkPath, ByVal points As Dictionary(Of Int64, OutputLinkManager.Couple)) As LinkPath
      Dim result As LinkPath

      Dim term As OutputLinkManager.Couple = Nothing
      Dim position As OutputLinkManager.IntersectionType = PathTouchTerminus(path, points, term)
      If position = OutputLinkManager.IntersectionType.None Then
        ' None of the points touches the path's terminus
        result = OutputLinkManager.RemoveCrossingPath(path, points)
      Else
        ' The path is detached before it is reshaped and attached at the touching point. A
        ' ShouldntRemoved path stays attached.
        path.Remove()                                                  ' We need to realign the path

        If (position And OutputLinkManager.IntersectionType.PathAtEnd) > 0 Then
          If (position And OutputLinkManager.IntersectionType.CoupleAtEnd) > 0 Then
            ' path's end = couple's path end
            result = term.Path
          ElseIf (position And OutputLinkManager.IntersectionType.CoupleAtStart) > 0 Then
            ' path's end = couple's path start; the couple's path degenerates to its parent
            result = term.Path.Parent
          Else
            ' path's end = couple's path middle; the couple's path is broken in two parts
            Dim tmp As LinkPath = New LinkPath(OutputLinkManager, term.Path.GetStartIndexByDirection(), term.Point, False)
            tmp.Register(term.Path.Parent)
            term.Path.SetPoints(term.Point, term.Path.GetEndIndexByDirection(), False)
            term.Path.Register(tmp)
            result = tmp
          End If
        Else
          ' The path now starts at the couple point it touched.
          path.SetPoints(term.Point, path.GetEndIndexByDirection(), False)
          If (position And OutputLinkManager.IntersectionType.CoupleAtEnd) > 0 Then
            ' the path becomes a child of the couple's path
            result = term.Path.AddPath(path, True)
          ElseIf (position And OutputLinkManager.IntersectionType.CoupleAtStart) > 0 Then
            ' the path becomes a child of the couple's path parent
            result = term.Path.Parent.AddPath(path, True)
          Else
            ' the couple's path is split and the path is connected at the split point
            Dim tmp As LinkPath = New LinkPath(OutputLinkManager, term.Path.GetStartIndexByDirection(), term.Point, False)
            tmp.Register(term.Path.Parent)
            term.Path.SetPoints(term.Point, term.Path.GetEndIndexByDirection(), False)
            term.Path.Register(tmp)
            path.Register(tmp)
            result = path
          End If
        End If
      End If
      Return result
    End Function


    ''' <summary>
    ''' Evaluates the relative position of a path and an existing couples. 
    ''' The relative position is  
    '''   PathAtStart | PathAtEnd | PathAtMiddle | PathStraddle | CoupleAtStart | CoupleAtEnd | CoupleAtMiddle | CoupleStraddle
    '''   e.g If path's start is couple's path middle, the relative position is encoded to couple at start (PathAtStart + CoupleAtMiddle)
    '''   if path's end equal couple's path start result = CoupleAtStart + PathAtEnd 
    '''   if path and coupleath are crossing result = PathMiddle + CoupleMiddle
    ''' </summary>
    ''' <param name="path"></param>
    ''' <param name="points"></param>
    ''' <param name="result"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function PathTouchTerminus(ByVal path As LinkPath, ByVal points As Dictionary(Of Int64, OutputLinkManager.Couple), ByRef result As OutputLinkManager.Couple) As OutputLinkManager.IntersectionType
      ' Stops at the first couple that sets any flag, so result and the returned flags describe
      ' that one couple. With no match, result is left as it was and None is returned. Path flags
      ' and couple flags are tested separately and combined.
      Dim tmp As OutputLinkManager.IntersectionType = OutputLinkManager.IntersectionType.None
      For Each couple As OutputLinkManager.Couple In points.Values
        If path.IsPathEndsWith(couple.Point) Then
          result = couple
          tmp = tmp Or OutputLinkManager.IntersectionType.PathAtEnd
        ElseIf path.IsPathStartsWith(couple.Point) Then
          result = couple
          tmp = tmp Or OutputLinkManager.IntersectionType.PathAtStart
        End If

        If couple.Path.IsPathEndsWith(couple.Point) Then              ' We have to test also the extremities of the coupled's path
          result = couple
          tmp = tmp Or OutputLinkManager.IntersectionType.CoupleAtEnd
        ElseIf couple.Path.IsPathStartsWith(couple.Point) Then
          result = couple
          tmp = tmp Or OutputLinkManager.IntersectionType.CoupleAtStart
        End If

        If tmp <> OutputLinkManager.IntersectionType.None Then
          Return tmp
        End If
      Next

      Return tmp
    End Function

    ''' <summary>
    ''' path shares this path's start and is shorter. It takes this path's place under Parent, and
    ''' this path is cut to run from path's end and hung under path. Example: this path Right
    ''' (0,2)-(8,2) with path (0,2)-(3,2) becomes (3,2)-(8,2) under path.
    ''' </summary>
    Public Function Insert(ByVal path As LinkPath, ByRef childIndex As Enums.Sides) As LinkPath
      If Logger.IsDebugEnabled Then
        If Not IsConnectable(path, Parent) Then
          Logger.Debug("Bad connection: {0}", ToString())
        End If
      End If

      path.Register(Parent)                                                                       ' in the present level
      SetPoints(path.GetEndIndexByDirection(), GetEndIndexByDirection(), False)               ' the get path
      Register(path)                                                                              ' the new path becomes part of the tree
      Return path
    End Function


    ''' <summary>
    ''' Inserts a path between the current path  and it's parent
    '''    Making a path to be the child of this current path ; the current path become child of the parent of the params path
    ''' </summary>
    ''' <param name="path"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Insert(ByVal path As LinkPath) As LinkPath
      ' Same direction defers to the splitting overload, and opposite returns Nothing. Otherwise a
      ' connector from this path's start to path's start replaces this path under Parent, and this
      ' path and path hang under it. Nothing is returned when that connector would be diagonal or
      ' a point.
      Select Case path.Direction
        Case Direction
          Return Insert(path, path.Direction)
        Case GetDualDirection()
          Return Nothing
        Case Else
          Dim newPath As New LinkPath(OutputLinkManager, GetStartIndexByDirection(), path.GetStartIndexByDirection(), False)
          Select Case newPath.Type
            Case PathType.Vertical, PathType.Horizontal
              newPath.Register(Parent)
              Register(newPath)
              path.Register(newPath)
              SetPoints(path.GetStartIndexByDirection(), GetEndIndexByDirection(), False)
              Return newPath
            Case Else
              Return Nothing
          End Select
      End Select
    End Function

    ''' <summary>
    ''' Builds a connector from path's end to this path's start and reverses the chain up to path
    ''' under it via Switch. The connector and this path are then registered under path.
    ''' </summary>
    Public Function Insert(ByVal path As LinkPath, ByVal isParent As Boolean) As LinkPath
      Dim newPath As New LinkPath(OutputLinkManager, path.GetEndIndexByDirection(), GetStartIndexByDirection(), False)
      Switch(path, newPath)
      newPath.Register(path)
      Register(path)
      Return newPath
    End Function

    ''' <summary>
    ''' Any other value returns the default Sides value.
    ''' </summary>
    Public Shared Function GetDualDirection(ByVal index As Enums.Sides) As Enums.Sides
      Select Case index
        Case Enums.Sides.Top : Return Enums.Sides.Bottom
        Case Enums.Sides.Bottom : Return Enums.Sides.Top
        Case Enums.Sides.Left : Return Enums.Sides.Right
        Case Enums.Sides.Right : Return Enums.Sides.Left
      End Select
      Return Nothing
    End Function

    Public Function GetDualDirection() As Enums.Sides
      Return GetDualDirection(Direction)
    End Function

    Friend Function Replace(ByRef path1 As LinkPath, ByRef path2 As LinkPath) As Boolean
      For i As Enums.Sides = Enums.Sides.Top To Enums.Sides.Bottom
        If path1 Is m_Child(i) Then
          m_Child(i) = path2
          If path2 IsNot Nothing Then
            path2.Parent = Me
          End If
          Return True
        End If
      Next
      Return False
    End Function

    ''' <summary>
    ''' Clears the whole subtree. ClearChilden drops only this level's references and leaves the
    ''' detached children's own children attached to them.
    ''' </summary>
    Public Sub Clear()
      For i As Enums.Sides = Enums.Sides.Top To Enums.Sides.Bottom
        Dim tmp As LinkPath = Child(i)
        If Not tmp Is Nothing Then
          tmp.Clear()
        End If
        m_Child(i) = Nothing
      Next
    End Sub

    Public Sub ClearChilden()
      For i As Enums.Sides = Enums.Sides.Top To Enums.Sides.Bottom
        Child(i) = Nothing
      Next
    End Sub

    ''' <summary>
    ''' Trims 0.66 cell off the start end only: Index(1) for Left and Top, Index(0) otherwise. The
    ''' end point is kept. A Right path from (2,5) to (7,5) covers 2.66 to 7 before the 0.3 is
    ''' applied.
    ''' </summary>
    Public Function GetAdjustedRectangle() As RectangleF
      Dim p1, p2 As PointF

      ' We deletes in path's rectangle one of the extremities of path adding a complement according to path's direction 
      ' To remove conflict with other free functional points 
      Select Case Type
        Case PathType.Horizontal
          Select Case Direction
            Case Enums.Sides.Left
              p1 = Index(0)
              p2 = New PointF(Index(1).X - 0.66, Index(1).Y)
            Case Else
              p1 = New PointF(Index(0).X + 0.66, Index(0).Y)
              p2 = Index(1)
          End Select
        Case Else
          Select Case Direction
            Case Enums.Sides.Top
              p1 = Index(0)
              p2 = New PointF(Index(1).X, Index(1).Y - 0.66)
            Case Else
              p1 = New PointF(Index(0).X, Index(0).Y + 0.66)
              p2 = Index(1)
          End Select
      End Select

      Return PointManager.ConvertRectangleFFromLine(p1, p2, 0.3F)
    End Function

    ''' <summary>
    ''' Counts the changes between horizontal and vertical from this path to Root; Root counts 0.
    ''' </summary>
    Public Function GetDimension() As Integer
      If Me Is OutputLinkManager.Root Then
        Return 0
      Else
        Return Parent.GetDimension() + IIf(Type <> Parent.Type, 1, 0)
      End If
    End Function

    ''' <summary>
    ''' Walks to Root and adds one display point and one index for each corner where the types
    ''' differ, ordered from this path toward Root.
    ''' </summary>
    Public Sub CreatePath(ByVal items As List(Of PointF), ByVal indexItems As List(Of Point))
      If Me IsNot OutputLinkManager.Root Then
        If Logger.IsDebugEnabled Then
          If Parent Is Nothing Then
            Logger.Debug("Error to create path: Parent is Nothing: Me {0} ", ToString())
          Else
            If Not Parent.HasChild(Direction) Then
              Logger.Debug("Error I'm not in the tree: Parent : {0}:Me {1}", Parent.ToString(), ToString())
            Else
              If Parent(Direction) IsNot Me Then
                Logger.Debug("Error I'm not in the tree: Parent : {0} - new me {1} : Me {2}", Parent.ToString(), Parent(Direction).ToString(), ToString())
              End If
            End If
          End If
        End If

        If Parent IsNot Nothing Then
          If Parent.Type <> Type Then
            items.Add(Parent.Point)
            indexItems.Add(GetStartIndexByDirection())
          End If
          Parent.CreatePath(items, indexItems)
        End If
      End If
    End Sub


    ''' <summary>
    ''' Point becomes the display coordinate of Index(0). Horizontal children inherit this Y and
    ''' vertical children this X, so each corner shares one coordinate with its parent.
    ''' </summary>
    Public Sub Convert()
      Point = OutputLinkManager.Fields.GetValuePoint(Index(0))
      Level = 0

      For i As Enums.Sides = Enums.Sides.Top To Enums.Sides.Bottom
        If HasChild(i) Then
          ' A child whose Key equals this Key is skipped unless the key is not positive, so a path
          ' listed as its own child is not converted.
          Dim tmp As LinkPath = Child(i)
          ' Anti cicle
          If tmp.Key <> Key OrElse Key <= 0 Then
            Select Case tmp.Type
              Case PathType.Horizontal
                tmp.ConvertHorizontal(Point.Y)
              Case Else
                tmp.ConvertVertical(Point.X)
            End Select
          End If
        End If
      Next
    End Sub

    Public Sub ConvertHorizontal(ByVal value As Single)
      Point = New PointF(OutputLinkManager.Fields.GetValueByIndexWidth(GetEndIndexByDirection.X), value)
      Level = Parent.Level + 1
      Convert(Point)
    End Sub

    ''' <summary>
    ''' When exactly one child continues straight on in Direction, this path and that child merge
    ''' through ExecuteExtract. A registered path of nonzero length is then indexed in Items by its
    ''' end cell, replacing any earlier entry there.
    ''' </summary>
    Private Sub Convert(ByVal value As PointF)
      Dim uDegree As Integer = 0
      Dim checkDirection As Enums.Sides
      For i As Enums.Sides = Enums.Sides.Top To Enums.Sides.Bottom
        If HasChild(i) Then
          Dim tmp As LinkPath = Child(i)
          uDegree += 1
          checkDirection = i
          Select Case tmp.Type
            Case PathType.Horizontal
              tmp.ConvertHorizontal(Point.Y)
            Case Else
              tmp.ConvertVertical(Point.X)
          End Select
        End If
      Next

      ' uDegree is converted to Boolean for the first test, so the condition amounts to uDegree =
      ' 1.
      If uDegree AndAlso uDegree = 1 Then
        If checkDirection = Direction AndAlso Type <> PathType.Point Then
          Me.ExecuteExtract()
        End If
      End If

      If Registered AndAlso Length Then
        Dim indexPoint As Point = GetEndIndexByDirection()
        If OutputLinkManager.Items.ContainsKey(indexPoint) Then
          OutputLinkManager.Items.Remove(indexPoint)
        End If
        OutputLinkManager.Items.Add(indexPoint, Me)
      End If

    End Sub

    Public Sub ConvertVertical(ByVal value As Single)
      Point = New PointF(value, OutputLinkManager.Fields.GetValueByIndexHeight(GetEndIndexByDirection.Y))
      Level = Parent.Level + 1
      Convert(Point)
    End Sub


    Public Sub Register(ByVal fields As Fields)
      Select Case Type
        Case PathType.Horizontal
          fields.UpdateHorizontalAvailability(Index(0).Y, Index(0).X, Index(1).X, OutputLinkManager.OccupiedValue)
        Case PathType.Vertical
          fields.UpdateVerticalAvailability(Index(0).X, Index(0).Y, Index(1).Y, OutputLinkManager.OccupiedValue)
      End Select
    End Sub


    ''' <summary>
    ''' Registration in the manager's lists happens even when parent is this path. The parent's
    ''' Direction slot is overwritten, so any earlier child there loses the link.
    ''' </summary>
    Friend Function Register(ByVal parent As LinkPath) As LinkPath
      Register()
      If Logger.IsDebugEnabled Then
        If Not IsConnectable(parent) Then                                                     ' for diagnostic purposes
          Logger.Debug(String.Format("Bad connection: Path {0} - {1} : Parent {2} - {3}", GetStartIndexByDirection().ToString(), GetEndIndexByDirection().ToString(), parent.GetStartIndexByDirection().ToString(), parent.GetEndIndexByDirection().ToString()))
        End If
      End If
      If Me Is parent Then                                                                    ' not really necessary but saver that the code 
        Return Me
      End If
      Me.Parent = parent                                                                        ' one path is only child of the same parent
      parent(Direction) = Me                                                   ' two children of a parent don't share the same direction
      Return Me
    End Function


    Private Function IsConnectable(ByVal path As LinkPath) As Boolean
      Return IsConnectable(path, Me)
    End Function

    ''' <summary>
    ''' Two paths connect when any end point of one equals any end point of the other. This is used
    ''' only for debug logging.
    ''' </summary>
    Private Function IsConnectable(ByVal path As LinkPath, ByVal parentPath As LinkPath) As Boolean
      Return path.Index(0).Equals(parentPath.Index(0)) OrElse path.Index(1).Equals(parentPath.Index(0)) OrElse path.Index(0).Equals(parentPath.Index(1)) OrElse path.Index(1).Equals(parentPath.Index(1))
    End Function

    ''' <summary>
    ''' Point paths never get a key or a list entry, and a registered path keeps its Key.
    ''' Non-horizontal types go to the vertical list.
    ''' </summary>
    Friend Sub Register()
      If Not Registered AndAlso Type <> PathType.Point Then
        Key = OutputLinkManager.GetCount
        Select Case Type
          Case PathType.Horizontal
            OutputLinkManager(OutputLinkManager.PathIndex.Horizontal).Add(Key, Me)
          Case Else
            OutputLinkManager(OutputLinkManager.PathIndex.Vertical).Add(Key, Me)
        End Select
        Registered = True
      End If
    End Sub


    ''' <summary>
    ''' Root and ShouldntRemoved paths are left as they are. Otherwise the parent slot is cleared
    ''' even when this path is not registered. Grid cells are not freed here.
    ''' </summary>
    Friend Sub Unregister()
      If Not Me Is OutputLinkManager.Root AndAlso Not ShouldntRemoved Then
        If Not Parent Is Nothing Then
          Parent(Direction) = Nothing
        End If
        If Registered Then
          UnregisterFromTreeOnly()
        End If
      End If
    End Sub

    ''' <summary>
    ''' Reserved for designer testing
    ''' </summary>
    Friend Sub UnregisterWithFree()
      If Registered AndAlso Not (Me Is OutputLinkManager.Root) Then
        UnregisterFromTreeOnly()
        Free()
        Parent(Direction) = Nothing
      End If
    End Sub

    Public Sub RemoveFromTree(ByVal owner As OutputLinkManager)
      If owner Is OutputLinkManager Then
        UnregisterFromTreeOnly()
      End If
    End Sub

    ''' <summary>
    ''' Removes only the manager-list entry. Parent and child links and grid cells stay as they are.
    ''' </summary>
    Private Sub UnregisterFromTreeOnly()
      Select Case Type
        Case PathType.Horizontal
          OutputLinkManager(OutputLinkManager.PathIndex.Horizontal).Remove(Key)
        Case Else
          OutputLinkManager(OutputLinkManager.PathIndex.Vertical).Remove(Key)
      End Select
      Registered = False
    End Sub

    ''' <summary>
    ''' Frees and unregisters this path and every ancestor up to and including stopRef, so stopRef
    ''' must lie on the parent chain.
    ''' </summary>
    Friend Sub Unregister(ByVal stopRef As LinkPath)
      Free()
      UnregisterFromTreeOnly()
      If Me IsNot stopRef Then
        Parent.Unregister(stopRef)
      End If
    End Sub

    ''' <summary>
    ''' Detects if a path or one of its descendant is not to be removed 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HasShouldntRemovedChild() As Boolean
      If ShouldntRemoved Then
        Return True
      End If
      Dim result As Boolean = False
      For i As Enums.Sides = Enums.Sides.Top To Enums.Sides.Bottom
        If HasChild(i) Then
          result = result OrElse Child(i).HasShouldntRemovedChild
        End If
      Next
      Return result
    End Function

    ''' <summary>
    ''' Makes an other tree point to appended to the this present tree
    ''' that means that links all children of path by calling register 
    ''' </summary>
    ''' <param name="path"></param>
    ''' <remarks></remarks>
    Public Sub Inherit(ByVal path As LinkPath)
      ' Moves every child of path except this one under this path, then clears this path's slot
      ' opposite its Direction.
      For i As Enums.Sides = Enums.Sides.Top To Enums.Sides.Bottom
        If path.HasChild(i) Then
          Dim tmp As LinkPath = path(i)
          If tmp IsNot Me Then
            tmp.Register(Me)
            path(i) = Nothing
          End If
        End If
      Next
      Me(GetDualDirection()) = Nothing

    End Sub

    ''' <summary>
    ''' Switches the parent t to t's child s. This will create a new path.(A case not treated yet for the time being) 
    ''' </summary>
    ''' <param name="root"></param>
    ''' <param name="newParent"></param>
    ''' <remarks> Let T be the parent of s and G be the parent of T (e.g. G->T->S).
    ''' Switch modifies:
    '''     G: No children and no parent
    '''     T: Parent becomes child and child becomes Parent
    '''     S: Original child become child of parent. Original parent is removed and replace be newParent
    ''' </remarks>
    Public Sub Switch(ByVal root As LinkPath, ByVal newParent As LinkPath)
      ' Reverses the parent chain from this path up to root. Each step flips Direction, hands its
      ' other children to newParent, and hangs itself under newParent before recursing with the
      ' old parent.
      If Me Is root AndAlso newParent IsNot Me Then
        newParent.Inherit(Me)
      Else
        Direction = GetDualDirection()
        newParent.Inherit(Me)
        Dim tmp As LinkPath = Parent
        Register(newParent)
        tmp.Switch(root, Me)
      End If
    End Sub

    ''' <summary>
    '''  T becomes child of S but leaving out S supper father.
    '''  Normally for the concerned paths the father should be the Root
    ''' </summary>
    ''' <param name="root"></param>
    ''' <param name="owner"></param>
    ''' <remarks></remarks>
    Public Sub SupperSwitch(ByVal root As LinkPath, ByVal owner As OutputLinkManager)
      ' Same reversal as Switch, but each path is moved to owner and loses its children first, so
      ' only the reversed chain remains.
      OutputLinkManager.Remove(Me)
      OutputLinkManager = owner
      Register()
      ClearChilden()
      Direction = GetDualDirection()
      Parent.SupperSwitch(root, owner, Me)
    End Sub

    Public Sub SupperSwitch(ByVal root As LinkPath, ByVal owner As OutputLinkManager, ByVal newParent As LinkPath)
      OutputLinkManager.Remove(Me)
      OutputLinkManager = owner
      ClearChilden()
      Direction = GetDualDirection()
      If Me Is root Then
        Register(newParent)
      Else
        Parent.SupperSwitch(root, owner, Me)
        Register(newParent)
      End If
    End Sub

    Public Sub SetLevel()
      Level = Parent.Level + 1
      For Each path As LinkPath In Children
        If path IsNot Nothing Then
          path.SetLevel()
        End If
      Next
    End Sub

    ''' <summary>
    ''' Moves this path and every ancestor up to root into owner and registers each there. Links
    ''' between them are kept.
    ''' </summary>
    Public Sub Integration(ByVal root As LinkPath, ByVal owner As OutputLinkManager)
      OutputLinkManager.Remove(Me)
      OutputLinkManager = owner
      Register()
      If Me IsNot root Then
        Parent.Integration(root, owner)
      End If
    End Sub


    Public Function HasDescendant(ByVal index As Enums.Sides) As Boolean
      Return HasChild(index) AndAlso Child(index).HasChild(index)
    End Function

    Public Function HasChild(ByVal index As Enums.Sides) As Boolean
      Return Child(index) IsNot Nothing
    End Function

    ''' <summary>
    ''' Is this path has a grandchild: a child of "index" that have a child at the same direction
    '''         (e.g index= Enums.Sides.left) ( r----> r'-----> r''
    ''' </summary>
    ''' <param name="index"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HasDescendant(ByVal index As Enums.Sides, ByVal index2 As Enums.Sides) As Boolean
      Return HasChild(index, index2) AndAlso Child(index).HasChild(index, index2)
    End Function

    ''' <summary>
    ''' Is this path has a child of "index" that have a child at the dual direction of "index2"
    '''       (e.g index= Enums.Sides.left, index2= Enums.Sides.Right) ( r->r'-> r''<-r'''
    ''' </summary>
    ''' <param name="index"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HasChild(ByVal index As Enums.Sides, ByVal index2 As Enums.Sides) As Boolean
      Return HasChild(index) AndAlso Child(index).HasChild(index2)
    End Function


    Public Function HasChild() As Boolean
      For i As Enums.Sides = Enums.Sides.Top To Enums.Sides.Bottom
        If HasChild(i) Then
          Return True
        End If
      Next
      Return False
    End Function

    ''' <remarks>Test is always done on the starting point</remarks>
    Public Function Contains(ByVal p As Point) As Boolean
      ' Inclusive at both ends. The Case a To b range relies on Index(0) not exceeding Index(1),
      ' which SetPoints keeps for horizontal and vertical paths. Point and diagonal paths contain
      ' nothing.
      Select Case Type
        Case PathType.Horizontal
          If p.Y = Index(0).Y Then
            Select Case p.X
              Case Index(0).X To Index(1).X
                Return True
            End Select
          End If
        Case PathType.Vertical
          If p.X = Index(0).X Then
            Select Case p.Y
              Case Index(0).Y To Index(1).Y
                Return True
            End Select
          End If
      End Select
      Return False
    End Function

    ''' <summary>
    ''' True when index continues straight for two levels, and this path and that child have
    ''' perpendicular children on opposite sides.
    ''' </summary>
    Public Function HasDualDescendant(ByVal index As Enums.Sides) As Boolean
      If HasChild(index) AndAlso Child(index).HasChild(index) Then
        Dim sides As Enums.Sides() = GetVerticalDirections(index)
        Return (HasChild(sides(0)) AndAlso Child(index).HasChild(sides(1))) OrElse (HasChild(sides(1)) AndAlso Child(index).HasChild(sides(0)))
      Else
        Return False
      End If
    End Function

    Public Function GetVerticalDirections(ByVal index As Enums.Sides) As Enums.Sides()
      Select Case index
        Case Enums.Sides.Left, Enums.Sides.Right
          Return New Enums.Sides() {Enums.Sides.Top, Enums.Sides.Bottom}
        Case Else
          Return New Enums.Sides() {Enums.Sides.Right, Enums.Sides.Left}
      End Select
    End Function

    Private Enum Opera
      Direction
      Low
      High
      Sign
    End Enum

    Public Function IsVertical(ByVal index As Enums.Sides) As Boolean
      Return Not (Direction = index OrElse Direction = GetDualDirection(index))
    End Function

    Public Function IsParallel(ByVal index As Enums.Sides) As Boolean
      Return Not IsVertical(index)
    End Function

    ''' <summary>
    ''' Reinitialize values manipulated by algorithms: crossing points and points to be canceled
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Reset()
      For Each path As LinkPath In Children
        If path IsNot Nothing Then
          path.Reset()
        End If
      Next
      CrossingPoints.Clear()
    End Sub

    ''' <summary>
    ''' Follows the straight run in index, up through parents (stopping below Root) or down through
    ''' children, and returns its last path.
    ''' </summary>
    Public Function GetExtreme(ByVal index As Enums.Sides, ByVal isParent As Boolean) As LinkPath
      If isParent Then
        If Parent IsNot OutputLinkManager.Root AndAlso Parent.Direction = index Then
          Return Parent.GetExtreme(index, isParent)
        End If
      Else
        If HasChild(index) Then
          Return Child(index).GetExtreme(index, isParent)
        End If
      End If
      Return Me
    End Function

    Public Function GetExtremeByParent(ByVal index As Enums.Sides) As LinkPath
      If Parent.Direction = GetDualDirection(index) Then
        Return Parent.GetExtremeByParent(index)
      Else
        If Parent.HasChild(index) Then
          Return Parent.Child(index).GetGrandChildByDirection(index)
        Else
          Return Me
        End If
      End If
    End Function

    Public Function GetGrandChildByDirection(ByVal index As Enums.Sides) As LinkPath
      If HasChild(index) Then
        Return Child(index).GetGrandChildByDirection(index)
      Else
        Return Me
      End If
    End Function

    Public Function IsDualPath(ByVal path As LinkPath) As Boolean
      If path Is Parent Then
        Return True
      Else
        For side As Enums.Sides = Enums.Sides.Top To Enums.Sides.Bottom
          If HasChild(side) AndAlso Me.Child(side) Is path Then
            Return True
          End If
        Next
      End If
      Return False
    End Function

    ''' <summary>
    ''' Looks for a crossing of couple's dual path first at a perpendicular parent, then at each
    ''' child except the slot opposite Direction.
    ''' </summary>
    Friend Function DualCoupleExists(ByVal couple As OutputLinkManager.Couple, ByRef result As OutputLinkManager.Couple) As Boolean
      If IsCornerNeighbor(Parent) AndAlso Parent.IsDualNeighbor(couple.DualPath, result) Then
        Return True
      Else
        For side As Enums.Sides = Enums.Sides.Top To Enums.Sides.Bottom
          If side <> GetDualDirection(Direction) AndAlso HasChild(side) AndAlso Child(side).IsDualNeighbor(couple.DualPath, result) Then
            Return True
          End If
        Next
      End If
      Return False
    End Function


    ''' <summary>
    ''' Only a perpendicular path can be a corner neighbour.
    ''' </summary>
    Public Function IsCornerNeighbor(ByVal path As LinkPath) As Boolean
      Select Case path.Direction
        Case Direction, GetDualDirection(Direction)
          Exit Select
        Case Else
          Return IsNeighbor(path)
      End Select
      Return False
    End Function


    ''' <summary>
    ''' Returns False when path is neither Parent nor this path's child in path's direction.
    ''' </summary>
    Public Function IsNeighbor(ByVal path As LinkPath) As Boolean
      If path Is Parent Then
        Return True
      ElseIf path Is Me(path.Direction) Then
        Return True
      End If
    End Function

    Friend Function IsDualNeighbor(ByVal path As LinkPath, ByRef result As OutputLinkManager.Couple) As Boolean
      For Each tmp As OutputLinkManager.Couple In CrossingPoints
        If tmp.DualPath.IsCornerNeighbor(path) Then
          result = tmp
          Return True
        End If
      Next
    End Function

    ''' <summary>
    ''' When not at the end, the terminus is the child opposite neighborDirection and extreme is the
    ''' tail of its straight run. At the end, it is Parent if Parent points opposite (walking up its
    ''' run), else Parent's child in neighborDirection (walking down). extreme is left unchanged
    ''' when nothing is found.
    ''' </summary>
    Private Function GetTerminus(ByVal neighborIsAtEnd As Boolean, ByVal neighborDirection As Enums.Sides, ByRef extreme As LinkPath) As LinkPath
      Dim terminus As LinkPath = Nothing
      Dim dualDirection As Enums.Sides = GetDualDirection(neighborDirection)
      If Not neighborIsAtEnd Then
        If HasChild(dualDirection) Then
          terminus = Child(dualDirection)
          extreme = terminus
          While extreme.HasChild(dualDirection)
            extreme = extreme(dualDirection)
          End While
        End If
      ElseIf Parent.Direction = dualDirection Then
        terminus = Parent
        extreme = terminus
        While extreme.Parent.Direction = dualDirection
          extreme = extreme.Parent
        End While
      ElseIf Parent.HasChild(neighborDirection) Then
        terminus = Parent(neighborDirection)
        extreme = terminus
        While extreme.HasChild(neighborDirection)
          extreme = extreme(neighborDirection)
        End While
      End If
      Return terminus
    End Function

    ''' <summary>
    ''' Refuses Root, horizontal paths, paths continuing their parent's direction, paths with a
    ''' straight child, and parents with a child pointing back. At the corner end the parent must
    ''' not be Root; otherwise this path needs a child. The combined child count may be at most 3.
    ''' </summary>
    Private Function IsOperableHorizontal(ByVal cornerIsAtEnd As Boolean, ByVal neighborDirection As Enums.Sides) As Boolean
      If Me Is OutputLinkManager.Root OrElse
          Type = PathType.Horizontal OrElse
          Parent.Direction = Direction OrElse
          HasChild(Direction) OrElse
          Parent.HasChild(GetDualDirection()) Then
        Return False
      End If
      If cornerIsAtEnd Then
        If Parent Is OutputLinkManager.Root Then
          Return False
        End If
      ElseIf Not HasChild() Then
        Return False
      End If
      Return NumberOfChildren() + Parent.NumberOfChildren <= 3
    End Function

    ''' <summary>
    ''' Climbs while each parent is left childless, stopping at Root. Grid cells are not freed here;
    ''' Free does that. Parent must be set.
    ''' </summary>
    Public Sub Remove()
      If Not ShouldntRemoved Then
        Unregister()
        If Not Parent.HasChild AndAlso Parent IsNot OutputLinkManager.Root Then
          Parent.Remove()
        End If
      End If
    End Sub


    ''' <summary>
    ''' Same exclusions as the horizontal test, with vertical paths refused. At the corner end this
    ''' path needs children and Parent no child in neighborDirection. Otherwise Parent must not be
    ''' Root and this path must have no child opposite neighborDirection.
    ''' </summary>
    Private Function IsOperableVertical(ByVal cornerIsAtEnd As Boolean, ByVal neighborDirection As Enums.Sides) As Boolean

      If Me Is OutputLinkManager.Root OrElse
          Type = PathType.Vertical OrElse
          Parent.Direction = Direction OrElse
          HasChild(Direction) OrElse
          Parent.HasChild(GetDualDirection()) Then
        Return False
      End If

      If cornerIsAtEnd Then
        If HasChild() AndAlso Not Parent.HasChild(neighborDirection) Then
          Return True
        End If
      ElseIf Parent IsNot OutputLinkManager.Root AndAlso Not HasChild(GetDualDirection(neighborDirection)) Then
        Return True
      End If
      Return False
    End Function

    ''' <summary>
    ''' No child or parent direction may be perpendicular to index. Two children on this path
    ''' together with two on Parent are refused.
    ''' </summary>
    Private Function IsOperableTypeN(ByVal index As Enums.Sides) As Boolean
      If Parent Is OutputLinkManager.Root Then
        Return False
      End If
      For Each side As Enums.Sides In GetVerticalDirections(index)
        If HasChild(side) OrElse Parent.Direction = side Then
          Return False
        End If
      Next
      If NumberOfChildren() = 2 AndAlso Parent.NumberOfChildren() = 2 Then
        Return False
      Else
        Return True
      End If
    End Function

    ''' <summary>
    ''' Moves the run from ExtremeChild up to this path (exclusive), then the run from ExtremeParent
    ''' down through Direction children to Parent (inclusive), and this path last. ExtremeParent
    ''' must reach Parent by following children in Direction.
    ''' </summary>
    Public Function MoveTypeNHorizontally(ByVal operation As OutputLinkManager.OperationTriple) As Boolean
      If operation.ExtremeChild IsNot Nothing Then
        Dim tmp As LinkPath = operation.ExtremeChild
        While tmp IsNot Me
          tmp.MoveHorizontally(operation.Solution)
          tmp = tmp.Parent
        End While
      End If

      If operation.ExtremeParent IsNot Nothing Then
        Dim tmp As LinkPath = operation.ExtremeParent
        tmp.MoveHorizontally(operation.Solution)
        ' Parent is moved too: the loop moves each path after stepping to it, including the one
        ' that ends the loop.
        Do While tmp IsNot Parent
          tmp = tmp(Direction)
          tmp.MoveHorizontally(operation.Solution)
        Loop
      End If
      MoveHorizontally(operation.Solution)

      Return True
    End Function


    Public Function MoveTypeNVertically(ByVal operation As OutputLinkManager.OperationTriple) As Boolean
      If operation.ExtremeChild IsNot Nothing Then
        Dim tmp As LinkPath = operation.ExtremeChild
        While tmp IsNot Me
          tmp.MoveVertically(operation.Solution)
          tmp = tmp.Parent
        End While
      End If

      If operation.ExtremeParent IsNot Nothing Then
        Dim tmp As LinkPath = operation.ExtremeParent
        tmp.MoveVertically(operation.Solution)
        Do While tmp IsNot Parent
          tmp = tmp(Direction)
          tmp.MoveVertically(operation.Solution)
        Loop
      End If
      MoveVertically(operation.Solution)

      Return True
    End Function

    ''' <summary>
    ''' Index is written directly, so Length and Rectangle are not recomputed. Neighbours are freed
    ''' before the change and reallocated after it, so the grid follows the new position.
    ''' </summary>
    Public Function MoveTypeNInside(ByVal operation As OutputLinkManager.OperationTriple) As Boolean
      FreeNeighbors()
      Select Case Type
        Case PathType.Horizontal
          Index(0).Y = operation.Solution
          Index(1).Y = operation.Solution
        Case PathType.Vertical
          Index(0).X = operation.Solution
          Index(1).X = operation.Solution
      End Select
      AdjustNeighbors()
      AllocateNeighbors()
      Return True
    End Function

    ''' <summary>
    ''' Looks for a row (horizontal) or column (vertical) strictly between operation.Point(0) and
    ''' the nearer of the terminus and extreme ends. It walks away from Point(0) and takes the first
    ''' free one. Example: a path at Y=10 with Point(0).Y=12, terminus Y=18 and extreme Y=25 gives
    ''' context 18 and sign 1, so rows 13 to 17 are tried.
    ''' </summary>
    Public Function CanMoveTypeNInside(ByVal operation As OutputLinkManager.OperationTriple) As Boolean
      operation.SoloChangeable = False
      Dim terminus, extreme As Point
      ' A TerminusParent or Terminus that is this path's Parent is measured at its start, the end
      ' away from this path; any other path is measured at its end.
      If operation.TerminusParent Is Parent Then
        extreme = operation.TerminusParent.GetStartIndexByDirection()
      Else
        extreme = operation.TerminusParent.GetEndIndexByDirection()

      End If

      If operation.Terminus Is Parent Then
        terminus = operation.Terminus.GetStartIndexByDirection()
      Else
        terminus = operation.Terminus.GetEndIndexByDirection()
      End If

      Select Case Type
        Case PathType.Horizontal
          Dim context As Integer = IIf(Math.Abs(Index(0).Y - terminus.Y) <= Math.Abs(Index(0).Y - extreme.Y), terminus.Y, extreme.Y)
          Dim sign As Integer = CInt(IIf(Index(0).Y <= operation.Point(0).Y, 1, -1))
          If Math.Abs(context - operation.Point(0).Y) > 1 Then
            Dim start As Integer = operation.Point(0).Y + sign
            Dim finish As Integer = context - sign
            For i As Integer = start To finish Step sign
              If OutputLinkManager.Fields.IsHorizontalAvailable(i, Index(0).X, Index(1).X) Then
                operation.SoloSolution = i
                operation.SoloChangeable = True
                Return True
              End If
            Next
          End If
        Case PathType.Vertical
          Dim context As Integer = IIf(Math.Abs(Index(0).X - terminus.X) <= Math.Abs(Index(0).X - extreme.X), terminus.X, extreme.X)
          Dim sign As Integer = CInt(IIf(Index(0).X <= operation.Point(0).X, 1, -1))
          If Math.Abs(context - operation.Point(0).X) > 1 Then
            Dim start As Integer = operation.Point(0).X + sign
            Dim finish As Integer = context - sign
            For i As Integer = start To finish Step sign
              If OutputLinkManager.Fields.IsVerticalAvailable(i, Index(0).Y, Index(1).Y) Then
                operation.SoloSolution = i
                operation.SoloChangeable = True
                Return True
              End If
            Next
          End If
      End Select
      Return False
    End Function


    ''' <summary>
    ''' Searches up to 12 rows for a place to move this path in Y together with its straight runs of
    ''' children and parents. It fills ExtremeChild, ExtremeParent, Exchangeable, SoloChangeable and
    ''' SoloSolution.
    ''' </summary>
    Public Function CanMoveTypeNVertically(ByVal operation As OutputLinkManager.OperationTriple) As Boolean
      If Parent Is OutputLinkManager.Root OrElse (
          Parent.Direction <> Direction AndAlso
          Parent.HasChild(GetDualDirection(Direction))) Then
        Return False
      End If

      ' Initializing
      ' solo holds solo changeable path
      ' exchange holds exchangeable path
      ' mix holds exchangeable two paths at same place via a third 
      Dim av As Fields.Availability = Fields.Availability.Unoccupied
      Dim pathStart As Point = GetStartIndexByDirection()
      Dim pathEnd As Point = GetEndIndexByDirection()

      operation.Exchangeable = False
      operation.SoloChangeable = False

      Dim pStart, pEnd As Point
      ' sign follows this path's X orientation. pStart and pEnd are ordered so the operation
      ' points run the same way as the path.
      Dim sign As Integer = CInt(IIf(pathEnd.X <= pathStart.X, 1, -1))

      If sign = CInt(IIf(operation.Point(1).X <= operation.Point(0).X, 1, -1)) Then
        pStart = operation.Point(0)
        pEnd = operation.Point(1)
      Else
        pStart = operation.Point(1)
        pEnd = operation.Point(0)
      End If

      Dim delta As Integer = CInt(IIf(pEnd.Y <= pathEnd.Y, 1, -1))
      ' Example: pEnd.Y=30 and pathEnd.Y=40 give delta=1, start=29 and finish=18. When pEnd.Y -
      ' 12*delta is negative, finish is taken from row 0 before GetVValidIndex.
      Dim start As Integer = OutputLinkManager.Fields.GetVValidIndex(pEnd.Y - delta)
      Dim finish As Integer = OutputLinkManager.Fields.GetVValidIndex(IIf(pEnd.Y - (12 * delta) >= 0, pEnd.Y - (12 * delta), 0))

      If start = finish Then
        Return False
      End If

      If HasChild(Direction) Then
        ' In the case we have a child a this path is moved to another place in the parallel direction, 
        ' If the children is able to follow the same direction and high as this path, this should be maintained so that to a list of paths would be moved together.
        Dim extreme As LinkPath = Nothing
        If Not Child(Direction).CanMoveWithChildren(operation.DirectionVertical, finish, extreme) Then
          Return False
        End If
        operation.ExtremeChild = extreme
      End If
      If HasChild(operation.DirectionVertical) Then
        ' We have a child on the direction we are working with. The high is limited by the child high
        finish = GetBound(operation.DirectionVertical, finish, Child(operation.DirectionVertical).GetEndIndexByDirection())

        ' If this path has child and moved opposity to branch direction, the movement is limited by the terminus sibling child
        ' If this extremety is at high Y and left X and we are moving it giw to right, the movement is limited by the branch terminus sibling child
      Else
        Dim siblingIndex As Integer = CInt(IIf(HasChild(GetDualDirection(operation.DirectionVertical)), 1, 0))
        If (Math.Abs(pathEnd.Y - finish) > 0 AndAlso Not OutputLinkManager.Fields.GetMaxIndexVertical(pathEnd.X, OutputLinkManager.Fields.GetVValidIndex(pathEnd.Y - siblingIndex * sign), finish, finish, av)) _
           OrElse ((pEnd.Y - finish) * delta < 0) Then
          Return False
        End If
      End If

      ' A negative (pEnd.Y - finish) * delta means bounding pushed finish past pEnd, to the far
      ' side from the path. The check is repeated after each later bound.
      If ((pEnd.Y - finish) * delta) < 0 Then
        Return False
      End If

      Select Case Parent.Direction
        Case Direction
          ' If this path is under a parallel path, this later will move with this path and follow with approximately same low
          Dim extreme As LinkPath = Nothing
          If Not Parent.CanMoveWithParent(operation.DirectionVertical, finish, extreme) Then
            Return False
          End If
          operation.ExtremeParent = extreme
          ' The same movement with it's child are done for the parallel path (the higher father)
          If Parent.HasChild(operation.DirectionVertical) Then
            finish = GetBound(operation.DirectionVertical, finish, Parent(operation.DirectionVertical).GetEndIndexByDirection())
          Else
            Dim siblingIndex As Integer = CInt(IIf(Parent.HasChild(GetDualDirection(operation.DirectionVertical)), 1, 0))
            If (Math.Abs(pathStart.Y - finish) > 0 AndAlso Not OutputLinkManager.Fields.GetMaxIndexVertical(pathStart.X, OutputLinkManager.Fields.GetVValidIndex(pathStart.Y - siblingIndex * sign), finish, finish, av)) _
                OrElse ((pEnd.Y - finish) * delta < 0) Then
              Return False
            End If
          End If
        Case GetDualDirection(operation.DirectionVertical)
          finish = GetBound(operation.DirectionVertical, finish, Parent.GetStartIndexByDirection())
        Case Else
          If Parent.HasChild(operation.DirectionVertical) Then
            finish = GetBound(operation.DirectionVertical, finish, Parent(operation.DirectionVertical).GetEndIndexByDirection())
          Else
            If Math.Abs(pathStart.Y - finish) > 0 AndAlso Not OutputLinkManager.Fields.GetMaxIndexVertical(pathStart.X, OutputLinkManager.Fields.GetVValidIndex(pathStart.Y - sign), finish, finish, av) OrElse
               ((pEnd.Y - finish) * delta < 0) Then
              Return False
            End If
          End If
      End Select

      ' If the path's is passed the parent's end, this is not accepted and we are exiting the function
      If (pEnd.Y - finish) * delta < 0 Then
        Return False
      End If

      ' In this step we have to take account of the possibility that the path to be moved is passing over an other path.
      ' We have to see whether we are able to detect altering paths with the path and that are superimposable over this path 
      ' and in the case where one of them is found we pass it through this path; from where name mixchangeable
      Dim extremeLeft As Integer = pathEnd.X
      Dim extremeRight As Integer = pathStart.X

      If operation.ExtremeChild IsNot Nothing Then
        extremeLeft = operation.ExtremeChild.GetEndIndexByDirection().X
      End If
      If operation.ExtremeParent IsNot Nothing Then
        extremeRight = operation.ExtremeParent.GetStartIndexByDirection().X
      End If

      operation.Exchangeable = True
      ' Exchange needs the row at pStart.Y free on both sides of the corner: from extremeLeft to
      ' one cell before pEnd.X, and from one cell after pStart.X to extremeRight.
      operation.Exchangeable = operation.Exchangeable AndAlso OutputLinkManager.Fields.IsHorizontalAvailableLuxe(pStart.Y, extremeLeft, pEnd.X - sign)
      operation.Exchangeable = operation.Exchangeable AndAlso OutputLinkManager.Fields.IsHorizontalAvailableLuxe(pStart.Y, pStart.X + sign, extremeRight)

      ' delta is reversed so the scan runs from start toward finish, nearest row to pEnd first.
      delta = delta * -1

      For i As Integer = start To finish Step delta
        If OutputLinkManager.Fields.IsHorizontalAvailableLuxe(i, extremeLeft, extremeRight) Then
          ' Path has also changes routage
          operation.SoloSolution = i
          operation.SoloChangeable = True
          ' The return value is Exchangeable, so a solo-only result still returns False. Callers
          ' must read SoloChangeable to see it.
          Return operation.Exchangeable
        End If
      Next
      Return operation.Exchangeable
    End Function


    ''' <summary>
    ''' Mirror of CanMoveTypeNVertically with X and Y swapped. It searches up to 12 columns and uses
    ''' GetMaxIndexHorizontal and IsVerticalAvailableLuxe.
    ''' </summary>
    Public Function CanMoveTypeNHorizontally(ByVal operation As OutputLinkManager.OperationTriple) As Boolean
      Dim extraIndex As Integer
      If Parent Is OutputLinkManager.Root OrElse (
          Parent.Direction <> Direction AndAlso
          Parent.HasChild(GetDualDirection(Direction))) Then
        Return False
      End If

      ' Initializing
      ' solo holds solo changeable path
      ' exchange holds exchangeable path
      ' mix holds exchangeable two paths at same place via a third 
      Dim av As Fields.Availability = Fields.Availability.Unoccupied
      Dim pathStart As Point = GetStartIndexByDirection()
      Dim pathEnd As Point = GetEndIndexByDirection()

      operation.Exchangeable = False
      operation.SoloChangeable = False

      Dim pStart, pEnd As Point
      Dim sign As Integer = CInt(IIf(pathEnd.Y <= pathStart.Y, 1, -1))

      If sign = CInt(IIf(operation.Point(1).Y <= operation.Point(0).Y, 1, -1)) Then
        pStart = operation.Point(0)
        pEnd = operation.Point(1)
      Else
        pStart = operation.Point(1)
        pEnd = operation.Point(0)
      End If

      Dim delta As Integer = CInt(IIf(pEnd.X <= pathEnd.X, 1, -1))
      Dim start As Integer = OutputLinkManager.Fields.GetHValidIndex(pEnd.X - delta)
      ' Example: pEnd.X=3 with delta=1 gives 3-12<0, so finish is taken from 0 before
      ' GetHValidIndex.
      Dim finish As Integer = OutputLinkManager.Fields.GetHValidIndex(CInt(IIf(pEnd.X - (12 * delta) >= 0, pEnd.X - (12 * delta), 0)))
      Dim siblingIndex As Integer

      If start = finish Then
        Return False
      End If

      If HasChild(Direction) Then
        ' In the case we have a child a this path is moved to another place in the parallel direction, 
        ' If the children is able to follow the same direction and high as this path, this should be maintained so that to a list of paths would be moved together.
        Dim extreme As LinkPath = Nothing
        If Not Child(Direction).CanMoveWithChildren(operation.DirectionHorizontal, finish, extreme) Then
          Return False
        End If
        operation.ExtremeChild = extreme
      End If

      If HasChild(operation.DirectionHorizontal) Then
        ' We have a child on the direction we are working with. The high is limited by the child high
        finish = GetBound(operation.DirectionHorizontal, finish, Child(operation.DirectionHorizontal).GetEndIndexByDirection())

        ' If this path has child and moved opposity to branch direction, the movement is limited by the terminus sibling child
        ' If this extremety is at high Y and left X and we are moving it giw to right, the movement is limited by the branch terminus sibling child
      Else
        siblingIndex = CInt(IIf(HasChild(GetDualDirection(operation.DirectionHorizontal)), 1, 0))
        If (Math.Abs(pathEnd.X - finish) > 0 AndAlso Not OutputLinkManager.Fields.GetMaxIndexHorizontal(pathEnd.Y, OutputLinkManager.Fields.GetHValidIndex(pathEnd.X - siblingIndex * delta), finish, finish, av, extraIndex)) _
            OrElse ((pEnd.X - finish) * delta < 0) Then
          Return False
        End If
      End If

      If ((pEnd.X - finish) * delta) < 0 Then
        Return False
      End If

      Select Case Parent.Direction
        Case Direction

          ' If this path is under a parallel path, this later will move with this path and follow with approximately same low
          Dim extreme As LinkPath = Nothing
          If Not Parent.CanMoveWithParent(operation.DirectionHorizontal, finish, extreme) Then
            Return False
          End If
          operation.ExtremeParent = extreme

          ' The same movement with it's child are done for the parallel path (the higher father)
          If Parent.HasChild(operation.DirectionHorizontal) Then
            finish = GetBound(operation.DirectionHorizontal, finish, Parent(operation.DirectionHorizontal).GetEndIndexByDirection())
          Else
            siblingIndex = CInt(IIf(Parent.HasChild(GetDualDirection(operation.DirectionHorizontal)), 1, 0))
            If (Math.Abs(pathStart.X - finish) > 0 AndAlso Not OutputLinkManager.Fields.GetMaxIndexHorizontal(pathStart.Y, OutputLinkManager.Fields.GetHValidIndex(pathStart.X - siblingIndex * sign), finish, finish, av, extraIndex)) _
                OrElse ((pEnd.X - finish) * delta < 0) Then
              Return False
            End If

          End If

        Case GetDualDirection(operation.DirectionHorizontal)
          finish = GetBound(operation.DirectionHorizontal, finish, Parent.GetStartIndexByDirection())
        Case Else
          'If the Parent has a child at the directio being treated we are still on movement that is Optimizing 
          If Parent.HasChild(operation.DirectionHorizontal) Then
            finish = GetBound(operation.DirectionHorizontal, finish, Parent(operation.DirectionHorizontal).GetEndIndexByDirection())
          Else
            If Math.Abs(pathStart.X - finish) > 0 AndAlso Not OutputLinkManager.Fields.GetMaxIndexHorizontal(pathStart.Y, OutputLinkManager.Fields.GetHValidIndex(pathStart.X - delta), finish, finish, av, extraIndex) OrElse
               ((pEnd.X - finish) * delta < 0) Then
              Return False
            End If
          End If
      End Select

      ' If the path's is passed the parent's end, this is not accepted and we are exiting the function
      If (pEnd.X - finish) * delta < 0 Then
        Return False
      End If

      ' In this step we have to take account of the possibility that the path to be moved is passing over an other path.
      ' We have to see whether we are able to detect altering paths with the path and that are superimposable over this path 
      ' and in the case where one of them is found we pass it through this path; from where name mixchangeable
      Dim extremeTop As Integer = pathEnd.Y
      Dim extremeBottom As Integer = pathStart.Y

      If operation.ExtremeChild IsNot Nothing Then
        extremeTop = operation.ExtremeChild.GetEndIndexByDirection().Y
      End If
      If operation.ExtremeParent IsNot Nothing Then
        extremeBottom = operation.ExtremeParent.GetStartIndexByDirection().Y
      End If

      operation.Exchangeable = True
      operation.Exchangeable = operation.Exchangeable AndAlso OutputLinkManager.Fields.IsVerticalAvailableLuxe(pStart.X, extremeTop, pEnd.Y - sign)
      operation.Exchangeable = operation.Exchangeable AndAlso OutputLinkManager.Fields.IsVerticalAvailableLuxe(pStart.X, pStart.Y + sign, extremeBottom)

      delta = delta * -1

      For i As Integer = start To finish Step delta
        If OutputLinkManager.Fields.IsVerticalAvailableLuxe(i, extremeTop, extremeBottom) Then
          ' Path has also changes routage
          operation.SoloSolution = i
          operation.SoloChangeable = True
          Return operation.Exchangeable
        End If
      Next
      Return operation.Exchangeable
    End Function


    ''' <summary>
    ''' Left and Top move toward smaller coordinates, so the bound can only rise (Max); Right and
    ''' Bottom can only lower it (Min). Moving Left with bound 5 and p.X 8 gives 8.
    ''' </summary>
    Protected Function GetBound(ByVal index As Enums.Sides, bound As Integer, ByVal p As Point) As Integer
      Select Case index
        Case Enums.Sides.Left
          bound = Math.Max(bound, p.X)
        Case Enums.Sides.Right
          bound = Math.Min(bound, p.X)
        Case Enums.Sides.Top
          bound = Math.Max(bound, p.Y)
        Case Enums.Sides.Bottom
          bound = Math.Min(bound, p.Y)
        Case Else
      End Select
      Return bound
    End Function


    ''' <summary>
    ''' Walks up while the parent continues in this Direction, tightening bound at each end it
    ''' meets. It fails at Root, when a needed child in index is missing, or when Parent has a child
    ''' pointing back against Direction. extreme ends as the topmost path of the parallel run.
    ''' </summary>
    Public Function CanMoveWithParent(ByVal index As Enums.Sides, ByRef bound As Integer, ByRef extreme As LinkPath) As Boolean
      ' The path () is parallel to it's parent and moving in the high direction.
      ' In either case: the parent has or hasn't  a child following the same direction, the acceptable movement is limited by
      '  the movement of parent's  child in direction and/or the movement of the parent  in a parallel direction and "bound" parameter contains the approximate limite 
      ' - Pending paths
      '   If  "this" path is moving leftward in way to excess the parent end,then it stops at the end of the parent
      If Parent Is OutputLinkManager.Root Then
        Return False
      End If

      Select Case CType(Parent.Direction, Enums.Sides)
        Case Direction
          ' "this" And  its parent are moving in the same direction (by definition the direction is not equal to the branch direction)
          If Not HasChild(index) Then
            Return False
          End If
          bound = GetBound(index, bound, Child(index).GetEndIndexByDirection)
          Return Parent.CanMoveWithParent(index, bound, extreme)
        Case index
          'If the parent have a child that can follow the same direction , this path will not be constrained by the parent, otherwise the parent will push to opposite direction
          If Parent.HasChild(index) Then
            bound = GetBound(index, bound, Parent(index).GetEndIndexByDirection)
          Else
            Return False
          End If
        Case Else
          bound = GetBound(index, bound, Parent.GetStartIndexByDirection())
      End Select
      If Parent.HasChild(GetDualDirection(Direction)) Then
        Return False
      End If

      extreme = Me
      Return True
    End Function

    ''' <summary>
    ''' Walks down the straight run of children in Direction. Each path in the run must have a child
    ''' in index, whose end tightens bound. result is the last path of the run.
    ''' </summary>
    Public Function CanMoveWithChildren(ByVal index As Enums.Sides, ByRef bound As Integer, ByRef result As LinkPath) As Boolean
      ' In either case: the child has or hasn't  a child following the same direction, the acceptable movement is limited by
      '  the movement of child's  child in direction and/or the movement of the parent  in a parallel direction and "bound" parameter contains the approximate limite 
      ' - Pending paths
      '   If  "child"'s child in direction is parallel and has a cycle that continues until the root, the  movement of 'this path should be stopped the root position.
      '   
      If Not HasChild(index) Then
        Return False
      End If
      ' The direction where the stop is done is given by the position of the child.(higher Y if children is higher,highest  X, lowest ...)
      ' This position is not always bound (parent in other direction)   
      Dim extreme As Point = Child(index).GetEndIndexByDirection
      bound = GetBound(index, bound, extreme)
      ' If this path has a children which is parallel the movement of this is latter taking into account during all the process
      If HasChild(Direction) Then
        Return Child(Direction).CanMoveWithChildren(index, bound, result)
      End If
      result = Me
      Return True
    End Function

    ''' <summary>
    ''' Tests whether this non-horizontal path can shift along X, and records the options in
    ''' operation. Solo moves it alone to SoloSolution. Exchange keeps the incoming corner. Mix uses
    ''' a column MixSolution between the incoming points. The result is Exchangeable OrElse
    ''' Mixchangeable; SoloChangeable is only reported through operation.
    ''' </summary>
    Public Function CanHorizontallyMove(ByVal operation As OutputLinkManager.Operation) As Boolean
      Dim extraIndex As Integer
      ' Is operable checks:
      '    - whether the path and its direct descendant is able to move a long of the branch 
      ' direction without loss of the tree integrity
      ' Is operable horizontal differs between the parameters is at end or middle
      ' in first case the previous condition is done for the parent and for the terminus
      ' in other case the same condition is done for the path and for the child on the dual direction
      '
      If Not IsOperableHorizontal(operation.IsCornerAtEnd, operation.DirectionHorizontal) Then
        operation.Exchangeable = False
        operation.Mixchangeable = False
        operation.SoloChangeable = False
        Return False
      End If

      ' Initializing
      ' solo holds solo changeable path
      ' exchange holds exchangeable path
      ' mix holds exchangeable two paths at same place via a third 
      Dim av As Fields.Availability = Fields.Availability.Unoccupied
      operation.Mixchangeable = False
      operation.Exchangeable = True

      ' Getting the path's neighbor's points
      ' The current,the incoming (this current path was also an coming path) and the dual points.
      ' According to the parameter "at end" the value one of the points (the incoming or the dual is replaced by an terminus point (with its derived point)  
      Dim neighbors(0 To 3) As Point
      ' Example: Point(0)=(10,5) and Point(1)=(20,15) give neighbors(0)=(20,5),
      ' neighbors(3)=(1,1), neighbors(1)=(11,5) and neighbors(2)=(20,14). The derived points sit
      ' one cell inside each incoming end, so those end cells are left out of the availability
      ' tests.
      neighbors(0) = New Point(operation.Point(1).X, operation.Point(0).Y)

      ' index 3 hold the delta that determines the relative direction of the path
      neighbors(3) = New Point(CInt(IIf(operation.Point(0).X <= operation.Point(1).X, 1, -1)), CInt(IIf(operation.Point(0).Y <= operation.Point(1).Y, 1, -1)))
      neighbors(1) = New Point(operation.Point(0).X + neighbors(3).X, operation.Point(0).Y)                            ' Derived Index(0) from incoming path
      neighbors(2) = New Point(operation.Point(1).X, operation.Point(1).Y - neighbors(3).Y)                            ' Derived Index(1) from incoming path

      ' Point(2) is the terminus point (the other extremity of the incoming). If an other path with the same direction and same height than this path
      ' is encountered during the movement of this path, this other path is uncounted and will move the same way than this path.
      ' This cases and the previous description is applicable to the children of "This path"  or its parent:
      Dim secondLimit As Integer = operation.Point(2).X - neighbors(3).X
      ' In the same example with Point(2).X=30, secondLimit is 29 and thirdLimit is 21. The solo
      ' scan later walks X from 21 to 29, one cell inside both bounds.
      Dim thirdLimit As Integer = operation.Point(1).X + neighbors(3).X
      ' if the path will be connected through near the incoming path, this practic the best way for not causing an extra height of the tree.
      ' Here we anticipate this situation  saying the avoided point leading, As from the previous point see  bellow another secondLimit is needed
      Dim avoided As Integer = secondLimit
      ' Replacing the point with it's derived point according to "at end" 
      Dim terminusInclusive As Integer
      Dim terminusPoint As Point

      If operation.IsCornerAtEnd Then
        ' Will be moved  at end point . her torsion refers to it's host (the parent), there is not birth on the incoming path
        ' But this path handles who grows at the duality direction of the incoming direction
        ' Here we have to examine on wheteher modifying the inclusion of the parent will not modifies it's extension.
        ' its extension depends by on wheteher its inclusion
        operation.CornerDegrees = Me.NumberOfChildren
        ' Looking if this path's parent is in the same direction that the dual direction of this path (Dual means dual to the incoming path's direction)  
        If Parent.Direction = GetDualDirection(operation.DirectionHorizontal) Then
          terminusPoint = Parent.GetStartIndexByDirection
          ' The terminus must lie strictly farther from Point(0) in X than Point(1) does.
          ' Otherwise the moved path would reach or pass it, and every option is refused.
          If Math.Abs(terminusPoint.X - operation.Point(0).X) <= Math.Abs(operation.Point(1).X - operation.Point(0).X) Then
            operation.SoloChangeable = False
            operation.Exchangeable = False
            Return False
          End If
          operation.Terminus = Parent
          operation.ExtremeChild = Parent
        ElseIf Parent.HasChild(operation.DirectionHorizontal) Then
          terminusPoint = Parent(operation.DirectionHorizontal).GetEndIndexByDirection
          If Math.Abs(terminusPoint.X - operation.Point(0).X) <= Math.Abs(operation.Point(1).X - operation.Point(0).X) Then
            operation.SoloChangeable = False
            operation.Exchangeable = False
            Return False
          End If
          operation.Terminus = Parent(operation.DirectionHorizontal)
          operation.ExtremeChild = Parent(operation.DirectionHorizontal)
        End If
      Else
        operation.CornerDegrees = Parent.NumberOfChildren
        If HasChild(GetDualDirection(operation.DirectionHorizontal)) Then
          ' should Be moved: Point 
          ' Its height degree should be caculated
          operation.Terminus = Child(GetDualDirection(operation.DirectionHorizontal))
          terminusPoint = operation.Terminus.GetEndIndexByDirection
          If Math.Abs(terminusPoint.X - operation.Point(0).X) <= Math.Abs(operation.Point(1).X - operation.Point(0).X) Then
            operation.SoloChangeable = False
            operation.Exchangeable = False
            Return False
          End If
          operation.ExtremeChild = operation.Terminus
        End If
      End If

      operation.SoloChangeable = True

      If operation.Terminus IsNot Nothing Then
        ' Recalculating with the transformed terminus
        ' Does Limitation could occur due to bedding children at terminus direction?
        neighbors(1) = New Point(neighbors(2).X, operation.Point(0).Y)
        ' With a terminus, neighbors(1) now shares neighbors(2).X, so GetMaxIndexHorizontal below
        ' is called with equal from and to values. The solo range is narrowed only when the
        ' terminus is nearer than Point(2).
        If Math.Abs(terminusPoint.X - operation.Point(0).X) < Math.Abs(operation.Point(0).X - operation.Point(2).X) Then
          ' The solo solution can be acceptble if the terminus point is farther to the point from wheere the path is to be moved
          secondLimit = terminusPoint.X - neighbors(3).X
          ' A narrowed limit equal to Point(1).X leaves no column between, so solo is dropped
          ' while exchange and mix are still evaluated.
          If secondLimit = operation.Point(1).X Then
            operation.SoloChangeable = False
          End If
        End If
        ' avoided equals thirdLimit from here on, so the extra GetMaxIndexHorizontal check before
        ' the solo scan is skipped.
        avoided = thirdLimit
      End If

      terminusInclusive = neighbors(2).X
      If Not OutputLinkManager.Fields.GetMaxIndexHorizontal(neighbors(0).Y, neighbors(1).X, neighbors(2).X, terminusInclusive, av, extraIndex) Then
        operation.Exchangeable = False
        operation.SoloChangeable = False
        Return False
      End If

      ' The value reached by this path is the nearest path above or bellow, but this value might be not reached due basically to the presence of other paths.
      ' This remain the singular case where the path to be moved is movable with the incoming points (the dual point didn't maintained because of crossed path)
      ' Here we are dealing with  all oher cases, where the path we are moving this path has to deal  with other potential paths parallel or dual .
      ' The obstacle's detection is based mainly on handling concening firestly the the moved path then it's top and the motion boundaries and  testing the
      ' availability of the incoming boundaryies
      ' This origin of this aproach was created because of the admissibility in Rss channel of going back to a path and  wholes between parallel paths
      If terminusInclusive <> neighbors(2).X Then
        ' A terminusInclusive that comes back different from neighbors(2).X clears both exchange
        ' and solo. Mix is still searched below.
        operation.Exchangeable = False
        operation.SoloChangeable = False
      End If
      ' Exchange fails when the column at neighbors(0).X between neighbors(1).Y and neighbors(2).Y
      ' is occupied; a span under one row skips that test. The mix search then starts one step
      ' inside terminusInclusive and walks back toward neighbors(1).X. It takes the first X whose
      ' column between Point(0).Y and Point(2).Y is free.
      If Not operation.Exchangeable OrElse (Math.Abs(neighbors(1).Y - neighbors(2).Y) >= 1 AndAlso Not OutputLinkManager.Fields.IsVerticalAvailable(neighbors(0).X, neighbors(1).Y, neighbors(2).Y)) Then
        operation.Exchangeable = False
        If Math.Abs(neighbors(1).X - terminusInclusive) >= 1 Then
          For i As Integer = terminusInclusive - neighbors(3).X To neighbors(1).X Step -neighbors(3).X
            If OutputLinkManager.Fields.IsVerticalAvailable(i, operation.Point(0).Y, operation.Point(2).Y) Then
              operation.Mixchangeable = True
              operation.MixSolution = i
              Exit For
            End If
          Next
        End If
      End If
      ' If the solo changeable boolean variable is true we are searching for a solo path changeable from the terminus 
      ' Note: added here in site of the fact that the calculus of boundary was doubled in appearance in the same function (the second function follow the same processing as the first except for the terminus calculu s
      If Not operation.SoloChangeable Then
        Return (operation.Exchangeable OrElse operation.Mixchangeable)
      Else
        If Math.Abs(thirdLimit - avoided) > 0 Then
          If Not OutputLinkManager.Fields.GetMaxIndexHorizontal(operation.Point(0).Y, thirdLimit, avoided, secondLimit, av, extraIndex) Then
            operation.SoloChangeable = False
            Return (operation.Exchangeable OrElse operation.Mixchangeable)
          End If
        End If
        ' The first free column from thirdLimit toward secondLimit wins, so the solution nearest
        ' Point(1) is preferred.
        For i As Integer = thirdLimit To secondLimit Step neighbors(3).X
          If OutputLinkManager.Fields.IsVerticalAvailable(i, operation.Point(0).Y, operation.Point(2).Y) Then
            operation.SoloSolution = i
            Return (operation.Exchangeable OrElse operation.Mixchangeable)
          End If
        Next
        operation.SoloChangeable = False
      End If
      Return (operation.Exchangeable OrElse operation.Mixchangeable)

    End Function


    ''' <summary>
    ''' Only a vertical path that has children and is not directly under Root is tried. The corner
    ''' is put one cell diagonally off this path's start when reference is the parent, or off its
    ''' end otherwise. The solution handed back is that corner's X, not operation.SoloSolution.
    ''' </summary>
    Public Function CanHorizontallyMove(ByVal reference As LinkPath, ByRef solution As Integer) As Boolean
      ' Is Operable says wheyther the path low of the parent tree is sufficient to allows the movement on this path
      '
      If NumberOfChildren = 0 OrElse (Parent Is OutputLinkManager.Root) OrElse Type <> PathType.Vertical Then
        Return False
      End If
      Dim corner As Point
      Dim operation As New OutputLinkManager.Operation(Me, reference)

      If reference Is Parent Then
        corner = GetStartIndexByDirection()
        corner.Y += IIf(Direction = Enums.Sides.Top, -1, 1)
        ' Example: reference is Parent, Direction Bottom, Parent going Left, start (10,4). The
        ' corner becomes (11,5).
        corner.X += IIf(Parent.Direction = Enums.Sides.Left, 1, -1)
        operation.IsCornerAtEnd = False
      Else
        corner = GetEndIndexByDirection
        corner.Y += IIf(Direction = Enums.Sides.Top, 1, -1)
        corner.X += IIf(reference.Direction = Enums.Sides.Left, -1, 1)
        operation.IsCornerAtEnd = True
      End If
      operation.Point(1) = corner
      If CanHorizontallyMove(operation) Then
        solution = corner.X
        Return True
      End If
      Return False
    End Function

    ''' <summary>
    ''' Only a horizontal path is tried here, and it must have children, not sit directly under
    ''' Root, not be ShouldntRemoved, and have a vertical parent. It may have no child straight on
    ''' in its Direction, and Parent may have no child pointing back against it.
    ''' </summary>
    Public Function CanVerticallyMove(ByRef solution As Integer) As Boolean


      If NumberOfChildren = 0 OrElse (Parent Is OutputLinkManager.Root) OrElse Type <> PathType.Horizontal OrElse ShouldntRemoved Then
        Return False
      End If
      If Parent.Type = PathType.Horizontal OrElse HasChild(Direction) OrElse Parent.HasChild(GetDualDirection()) Then
        Return False
      End If

      ' The value initiative of the path, we benefit from above fact that the value are calculated according to Cartesian coordinates and the increasing 
      ' of the of the Y value is inverse proportional to the upward of the height

      Dim currentRow As Integer = Index(0).Y
      ' Y grows downward. highHigh is the smallest Y the path may reach and lowHigh the largest;
      ' both start at the current row, which means no movement. low and high are the rows just
      ' above and below, clamped to the field bounds.
      Dim low As Integer = Math.Max(OutputLinkManager.Fields.VerticalLowerBound, currentRow - 1)
      Dim high As Integer = Math.Min(OutputLinkManager.Fields.VerticalUpperBound, currentRow + 1)
      Dim highHigh As Integer = currentRow
      Dim lowHigh As Integer = currentRow
      Dim hasParaToUp As Boolean = False
      Dim hasParaToDown As Boolean = False
      Dim hasSameParentToUp As Boolean = False
      Dim hasSameParentToDown As Boolean = False

      Dim indexeEnd As Integer = GetEndIndexByDirection.X
      Dim indexStart As Integer = GetStartIndexByDirection.X
      Dim av As Fields.Availability

      ' Note bug to fix.Looking to parent based mode is to destructuring: the father is not always the root
      ' the processing should be between a path , its parent and children
      '  Each path has the possibility to move in the Y direction until finding a path a path to be passed over
      '  The article rss difined the UturnPath, giving a special traitement for generated paths, but this traitement applied also to all vertical paths.
      ' The U turn paths are the paths that resulted from the passing wholes of horizontal paths between vertical paths. They are characterized by 4 deductible properties:
      ' a path without child having a horizontal direction (in this case will be always vertical and this horizontal paths is constrainted by a parent and a child.
      ' As a horizontal path, it's is characterized by a downward delimitation .In front to constraint son path where = h - delta.
      ' - The child can't prevent verticality movement.
      ' in terms of availability the next high of a path can be equal to path high modulo path height
      '  When a such path is encountered, the configuration is modified channely.
      '   From where  two  sub sequent horizontal paths are connected in parallel direction, crossing a vertical path and beare as parents thissame vertical path, two other vertical paths named UturnPath.  They are different from the kinematics point of view 
      '  because they don't fullfill necesseraly the diodic property and each vertical path has a strict constraint determined by the peer horizontal path the murror position  of the other is related more to the child of path. (In the case where the child is not alligd in vertical direction this property is not applicale and in the case where the child has a vertical direction 

      '   a) Determining high start position 
      '      The exploration of a path to the top follow the same process as for the botton: evaluation of horizontal_low_bound and if doesn't changed the path' 
      '
      '
      ' Parent of parent

      ' --------------- head ---------------------
      ' high is highhigh if path has low child  
      ' high is low+12*fields.HitchHigh if path has not low child

      ' ----------------------- tail --------------
      ' low is highLow if path has a high child 
      ' low is topHigh - 12 * fields.HitchHigh if path has no high child

      If HasChild(Enums.Sides.Top) Then
        ' A Top child's end row caps upward movement, and the +1 keeps the moved path one row
        ' below it. A child ending at Y=8 gives highHigh=9.
        highHigh = Child(Enums.Sides.Top).GetEndIndexByDirection.Y + 1
        hasSameParentToUp = True
      End If

      If HasChild(Enums.Sides.Bottom) Then
        ' A Bottom child's end row caps downward movement one row above it. A child ending at Y=30
        ' gives lowHigh=29.
        lowHigh = Child(Enums.Sides.Bottom).GetEndIndexByDirection.Y - 1
        hasSameParentToDown = True
      End If


      ' -------- is there low paths between Me and Parent

      Select Case CType(Parent.Direction, Enums.Sides)
        ' The parent's start row caps movement away from the parent's direction. The parent's own
        ' child in its direction caps movement toward it. When a child of this path also bounds
        ' that side, the tighter value wins through Max or Min.
        Case Enums.Sides.Top
          ' The limit of the top movement depends on the relative position of this path and its parent end
          ' Case 1: This path is below the parent's end
          ' The top limit is then defined the end of the parent. Simply, if this path has an other path having as child and as father 
          ' We look only if we found intermediate paths
          ' This latter limit is of medium proprety: Both this path and the parent can go upward until the end of the parent except 
          ' in case one of them has a path that is the father of the concerned path for the movement that is nearer of the parent's top than parent's end. 0
          If Parent.HasChild(Enums.Sides.Top) Then
            hasParaToUp = True
            If hasSameParentToUp Then
              highHigh = Math.Max(Parent(Enums.Sides.Top).GetEndIndexByDirection().Y + 1, highHigh)
            Else
              highHigh = Parent(Enums.Sides.Top).GetEndIndexByDirection().Y + 1
            End If
          End If

          hasParaToDown = True
          If hasSameParentToDown Then
            lowHigh = Math.Min(Parent.GetStartIndexByDirection().Y - 1, lowHigh)
          Else
            lowHigh = Parent.GetStartIndexByDirection().Y - 1
          End If

        Case Enums.Sides.Bottom
          If Parent.HasChild(Enums.Sides.Bottom) Then
            hasParaToDown = True
            ' The limit of the top movement is defined by the index under the bottom child
            If hasSameParentToDown Then
              lowHigh = Math.Min(Parent(Enums.Sides.Bottom).GetEndIndexByDirection().Y - 1, lowHigh)
            Else
              lowHigh = Parent(Enums.Sides.Bottom).GetEndIndexByDirection().Y - 1
            End If
          End If
          hasParaToUp = True
          If hasSameParentToUp Then
            highHigh = Math.Max(Parent.GetStartIndexByDirection().Y + 1, highHigh)
          Else
            highHigh = Parent.GetStartIndexByDirection().Y + 1
          End If
        Case Else
      End Select

      ' A side not capped by this path's children is probed by GetMaxIndexVertical: at the end X,
      ' then at the start X, and up to 40 rows away when nothing bounds it. Any failed probe
      ' resets that limit to the current row, so that side offers nothing.
      If Not hasSameParentToUp Then
        If hasParaToUp Then
          If Not OutputLinkManager.Fields.GetMaxIndexVertical(indexeEnd, low, highHigh, highHigh, av) Then
            highHigh = currentRow
          End If
        Else
          If Not OutputLinkManager.Fields.GetMaxIndexVertical(indexeEnd, low, Math.Max(currentRow - 40, OutputLinkManager.Fields.VerticalLowerBound), highHigh, av) Then
            highHigh = currentRow
          Else
            If Not OutputLinkManager.Fields.GetMaxIndexVertical(indexStart, low, highHigh, highHigh, av) Then
              highHigh = currentRow
            End If
          End If
        End If
      ElseIf Not hasParaToUp AndAlso Not OutputLinkManager.Fields.GetMaxIndexVertical(indexStart, low, highHigh, highHigh, av) Then
        highHigh = currentRow
      End If
      If Not hasSameParentToDown Then
        If hasParaToDown Then
          If Not OutputLinkManager.Fields.GetMaxIndexVertical(indexeEnd, high, lowHigh, lowHigh, av) Then
            lowHigh = currentRow
          End If
        Else
          If Not OutputLinkManager.Fields.GetMaxIndexVertical(indexeEnd, high, Math.Min(currentRow + 40, OutputLinkManager.Fields.VerticalUpperBound), lowHigh, av) Then
            lowHigh = currentRow
          ElseIf Not OutputLinkManager.Fields.GetMaxIndexVertical(indexStart, high, lowHigh, lowHigh, av) Then
            lowHigh = currentRow
          End If
        End If
      ElseIf Not hasParaToDown AndAlso Not OutputLinkManager.Fields.GetMaxIndexVertical(indexStart, high, lowHigh, lowHigh, av) Then
        lowHigh = currentRow
      End If
      ' Equal limits leave no row to try.
      If highHigh = lowHigh Then
        Return False
      End If
      ' Candidate rows come from PointManager.GetIndexArray over the two limits. The current row
      ' is skipped, and the first row whose segment between the end X and start X is free is
      ' returned.
      Dim arr() As Integer = PointManager.GetIndexArray(highHigh, lowHigh, currentRow)
      For Each sol As Integer In arr
        If sol <> currentRow AndAlso OutputLinkManager.Fields.IsHorizontalAvailable(sol, indexeEnd, indexStart) Then
          solution = sol
          Return True
        End If
      Next
      Return False
    End Function

    ''' <summary>
    ''' Mirror of the X case for Y, with the coordinate roles swapped. Here Point(2) plays the part
    ''' Point(0) plays there, and the IsCornerAtEnd branches look at children and parent the other
    ''' way round.
    ''' </summary>
    Public Function CanVerticallyMove(ByVal operation As OutputLinkManager.Operation) As Boolean

      ' Initializing
      ' solo holds solo changeable path
      ' exchange holds exchangeable path
      ' mix holds exchangeable two paths at same place via a third 
      operation.Mixchangeable = False

      If Not IsOperableVertical(operation.IsCornerAtEnd, operation.DirectionVertical) Then
        operation.Exchangeable = False
        operation.Mixchangeable = False
        operation.SoloChangeable = False
        Return False
      End If

      operation.Terminus = Nothing
      operation.ExtremeChild = Nothing

      Dim av As Fields.Availability = Fields.Availability.Unoccupied
      operation.Exchangeable = True

      ' Getting the path's neighbor's points
      ' The current,the incoming (this current path was also an coming path) and the dual points.
      ' According to the parameter "at end" the value one of the points (the incoming or the dual is replaced by an terminus point (with its derived point)  
      Dim neighbors(0 To 3) As Point
      ' Example: Point(2)=(5,10) and Point(1)=(15,20) give neighbors(0)=(5,20),
      ' neighbors(3)=(1,1), neighbors(1)=(5,11) and neighbors(2)=(14,20).
      neighbors(0) = New Point(operation.Point(2).X, operation.Point(1).Y)

      ' index 3 hold the delta that determines the relative direction of the path
      neighbors(3) = New Point(CInt(IIf(operation.Point(2).X <= operation.Point(1).X, 1, -1)), CInt(IIf(operation.Point(2).Y <= operation.Point(1).Y, 1, -1)))
      neighbors(1) = New Point(operation.Point(2).X, operation.Point(2).Y + neighbors(3).Y)                            ' Derived Index(0) from incoming path
      neighbors(2) = New Point(operation.Point(1).X - neighbors(3).X, operation.Point(1).Y)                            ' Derived Index(1) from incoming path

      ' Point(2) is the terminus point (the other extremity of the incoming). If an other path with the same direction and same height than this path
      ' is encountered during the movement of this path, this other path is uncounted and will move the same way than this path.
      ' This cases and the previous description is applicable to the children of "This path"  or its parent:
      Dim firstLimit As Integer = operation.Point(0).Y - neighbors(3).Y
      ' firstLimit is one row before Point(0).Y and thirdLimit one row past Point(1).Y. The solo
      ' scan runs from thirdLimit to firstLimit.
      Dim thirdLimit As Integer = operation.Point(1).Y + neighbors(3).Y
      ' if the path will be connected through near the incoming path, this practic the best way for not causing an extra height of the tree.
      ' Here we anticipate this situation  saying the avoided point leading, As from the previous point see  bellow another secondLimit is needed
      Dim avoided As Integer = firstLimit
      ' Replacing the point with it's derived point according to "at end" 
      Dim terminusPoint As Point
      ' At the corner end, the terminus is this path's child opposite DirectionVertical. In the
      ' middle case it is Parent or Parent's child in DirectionVertical. The terminus must be
      ' strictly farther in Y than Point(1), or everything is refused.
      If operation.IsCornerAtEnd Then
        ' Will be moved  at end point . her torsion refers to it's host (the parent), there is not birth on the incoming path
        ' But this path handles who grows at the duality direction of the incoming direction
        operation.CornerDegrees = Parent.NumberOfChildren

        ' Since this path is at added corner end (parent's end)  its children immovable are immovibe
        If HasChild(GetDualDirection(operation.DirectionVertical)) Then
          ' should Be moved: Point 
          ' Its height degree should be caculated
          operation.Terminus = Child(GetDualDirection(operation.DirectionVertical))
          terminusPoint = operation.Terminus.GetEndIndexByDirection
          If Math.Abs(terminusPoint.Y - operation.Point(2).Y) <= Math.Abs(operation.Point(1).Y - operation.Point(2).Y) Then
            operation.SoloChangeable = False
            operation.Exchangeable = False
            Return False
          End If
          operation.ExtremeChild = operation.Terminus
        End If
      Else
        operation.CornerDegrees = NumberOfChildren()
        ' Looking if this path's parent is in the same direction that the dual direction of this path (Dual means dual to the incoming path's direction)  
        If Parent.Direction = GetDualDirection(operation.DirectionVertical) Then
          terminusPoint = Parent.GetStartIndexByDirection
          If Math.Abs(terminusPoint.Y - operation.Point(2).Y) <= Math.Abs(operation.Point(1).Y - operation.Point(2).Y) Then
            operation.SoloChangeable = False
            operation.Exchangeable = False
            Return False
          End If
          operation.Terminus = Parent
          operation.ExtremeChild = Parent

        ElseIf Parent.HasChild(operation.DirectionVertical) Then
          terminusPoint = Parent(operation.DirectionVertical).GetEndIndexByDirection
          If Math.Abs(terminusPoint.Y - operation.Point(2).Y) <= Math.Abs(operation.Point(1).Y - operation.Point(2).Y) Then
            operation.SoloChangeable = False
            operation.Exchangeable = False
            Return False
          End If
          operation.Terminus = Parent(operation.DirectionVertical)
          operation.ExtremeChild = Parent(operation.DirectionVertical)
        End If
      End If

      operation.SoloChangeable = True

      If operation.Terminus IsNot Nothing Then
        ' Recalculating with the transformed terminus
        ' Does Limitation could occur due to bedding children at terminus direction?
        neighbors(1) = New Point(operation.Point(2).X, neighbors(2).Y)
        If Math.Abs(terminusPoint.Y - operation.Point(2).Y) < Math.Abs(operation.Point(2).Y - operation.Point(0).Y) Then
          ' The solo solution can be acceptble if the terminus point is farther to the point from wheere the path is to be moved
          firstLimit = terminusPoint.Y - neighbors(3).Y
          If firstLimit = operation.Point(1).Y Then
            operation.SoloChangeable = False
          End If
        End If
        avoided = thirdLimit
      End If
      ' Unlike the X case, a failed GetMaxIndexVertical here returns False at once, so no mix
      ' column is searched.
      Dim terminusInclusive As Integer = neighbors(2).Y

      ' The value reached by this path is the nearest path above or bellow, but this value might be not reached due basically to the presence of other paths.
      ' This remain the singular case where the path to be moved is movable with the incoming points (the dual point didn't maintained because of crossed path)
      ' Here we are dealing with  all oher cases, where the path we are moving this path has to deal  with other potential paths parallel or dual .
      ' The obstacle's detection is based mainly on handling concening firestly the the moved path then it's top and the motion boundaries and  testing the
      ' availability of the incoming boundaryies
      ' This origin of this aproach was created because of the admissibility in Rss channel of going back to a path and  wholes between parallel paths
      If (Math.Abs(neighbors(1).Y - neighbors(2).Y) > 0) AndAlso Not OutputLinkManager.Fields.GetMaxIndexVertical(neighbors(0).X, neighbors(1).Y, neighbors(2).Y, terminusInclusive, av) Then
        operation.Exchangeable = False
        operation.SoloChangeable = False
        Return False
      End If

      If terminusInclusive <> neighbors(2).Y Then
        operation.Exchangeable = False
        operation.SoloChangeable = False
      End If

      If Not operation.Exchangeable OrElse (Math.Abs(neighbors(1).X - neighbors(2).X) >= 1 AndAlso Not OutputLinkManager.Fields.IsHorizontalAvailable(neighbors(0).Y, neighbors(1).X, neighbors(2).X)) Then
        operation.Exchangeable = False
        If Math.Abs(neighbors(1).Y - terminusInclusive) >= 1 Then
          For i As Integer = terminusInclusive - neighbors(3).Y To neighbors(1).Y Step -neighbors(3).Y
            If OutputLinkManager.Fields.IsHorizontalAvailable(i, operation.Point(2).X, operation.Point(0).X) Then
              operation.Mixchangeable = True
              operation.MixSolution = i
              Exit For
            End If
          Next
        End If
      End If

      ' If the solo changeable boolean variable is true we are searching for a solo path changeable from the terminus 
      ' Note: added here in site of the fact that the calculus of boundary was doubled in appearance in the same function (the second function follow the same processing as the first except for the terminus calculu s
      If Not operation.SoloChangeable Then
        Return (operation.Exchangeable OrElse operation.Mixchangeable)
      Else
        If Math.Abs(thirdLimit - avoided) > 0 Then
          If Not OutputLinkManager.Fields.GetMaxIndexVertical(operation.Point(2).X, thirdLimit, avoided, firstLimit, av) Then
            operation.SoloChangeable = False
            Return (operation.Exchangeable OrElse operation.Mixchangeable)
          End If
        End If
        For i As Integer = thirdLimit To firstLimit Step neighbors(3).Y
          If OutputLinkManager.Fields.IsHorizontalAvailable(i, operation.Point(2).X, operation.Point(0).X) Then
            operation.SoloSolution = i
            Return (operation.Exchangeable OrElse operation.Mixchangeable)
          End If
        Next
        operation.SoloChangeable = False
        Return (operation.Exchangeable OrElse operation.Mixchangeable)
      End If
    End Function

    ''' <summary>
    ''' Fills p with {fixed coordinate, first, last, step}, pulling excluded ends one step inward.
    ''' Example: horizontal (3,7) to (8,7) with both ends excluded gives {7,4,7,1}. It fails when
    ''' the exclusions outnumber the cells, e.g. equal points with one end excluded.
    ''' </summary>
    Private Function GetParameters(ByVal isStartPointExcluded As Boolean, ByVal isEndPointExcluded As Boolean, ByVal startPoint As Point, ByVal endPoint As Point, ByVal kind As PathType, ByRef p As Integer()) As Boolean
      p(1) = CInt(IIf(kind = PathType.Horizontal, startPoint.X, startPoint.Y))
      p(2) = CInt(IIf(kind = PathType.Horizontal, endPoint.X, endPoint.Y))
      p(3) = CInt(IIf(p(1) <= p(2), 1, -1))
      p(0) = CInt(IIf(kind = PathType.Horizontal, startPoint.Y, startPoint.X))
      If IIf(isStartPointExcluded, 1, 0) + IIf(isEndPointExcluded, 1, 0) > System.Math.Abs(p(1) - p(2)) Then
        Return False
      End If
      If isStartPointExcluded Then
        p(1) += p(3)
      End If
      If isEndPointExcluded Then
        p(2) -= p(3)
      End If

      Return True

    End Function

    ''' <summary>
    ''' A tie goes to Index(1).
    ''' </summary>
    Public Function GetFarPoint(ByVal p As Point, ByVal i As PathType) As Point
      Select Case i
        Case PathType.Horizontal
          If Math.Abs(Index(0).X - p.X) <= Math.Abs(Index(1).X - p.X) Then
            Return Index(1)
          Else
            Return Index(0)
          End If
        Case PathType.Vertical
          If Math.Abs(Index(0).Y - p.Y) <= System.Math.Abs(Index(1).Y - p.Y) Then
            Return Index(1)
          Else
            Return Index(0)
          End If
      End Select

    End Function

    ''' <summary>
    ''' True when root is this path or an ancestor below Root.
    ''' </summary>
    Public Function IsGrandParent(root As LinkPath) As Boolean
      If Me Is root Then
        Return True
      End If
      If Parent IsNot Nothing AndAlso Parent IsNot OutputLinkManager.Root Then
        Return Parent.IsGrandParent(root)
      End If
      Return False
    End Function


    ''' <summary>
    ''' Reconnects after a move. Every child starts at this path's end, Parent ends at this path's
    ''' start, and all of Parent's children, this one included, start there too. Far ends stay put,
    ''' so neighbours stretch or shrink.
    ''' </summary>
    Friend Sub AdjustNeighbors()
      Dim startIndex As Point = GetEndIndexByDirection()
      For i As Enums.Sides = Enums.Sides.Top To Enums.Sides.Bottom
        If HasChild(i) Then
          Child(i).SetPoints(startIndex, Child(i).GetEndIndexByDirection(), False)
        End If
      Next
      startIndex = GetStartIndexByDirection()
      Parent.SetPoints(Parent.GetStartIndexByDirection(), startIndex, False)

      For i As Enums.Sides = Enums.Sides.Top To Enums.Sides.Bottom
        If Parent.HasChild(i) Then
          Parent(i).SetPoints(startIndex, Parent(i).GetEndIndexByDirection(), False)
        End If
      Next
    End Sub

    Public Sub Free()
      Select Case Type
        Case PathType.Horizontal
          OutputLinkManager.Fields.UpdateHorizontalAvailability(Index(0).Y, Index(0).X, Index(1).X, Fields.Availability.Unoccupied)
        Case PathType.Vertical
          OutputLinkManager.Fields.UpdateVerticalAvailability(Index(0).X, Index(0).Y, Index(1).Y, Fields.Availability.Unoccupied)

      End Select
    End Sub

    Public Sub Allocate()
      Select Case Type
        Case PathType.Horizontal
          OutputLinkManager.Fields.UpdateHorizontalAvailability(Index(0).Y, Index(0).X, Index(1).X, OutputLinkManager.OccupiedValue)
        Case PathType.Vertical
          OutputLinkManager.Fields.UpdateVerticalAvailability(Index(0).X, Index(0).Y, Index(1).Y, OutputLinkManager.OccupiedValue)

      End Select
    End Sub

    ''' <summary>
    ''' Climbs to root before setting Level, so Parent.Level is already final when this Level is
    ''' computed.
    ''' </summary>
    Public Sub Allocate(ByVal root As LinkPath)
      Allocate()
      Register()
      If Me IsNot root Then
        Parent.Allocate(root)
      End If
      If Parent IsNot Nothing Then
        Level = Parent.Level + 1
      End If
    End Sub


    ''' <summary>
    ''' This path is freed as one of Parent's children. Parent must be set.
    ''' </summary>
    Public Sub FreeNeighbors()
      For i As Enums.Sides = Enums.Sides.Top To Enums.Sides.Bottom
        If HasChild(i) Then
          Child(i).Free()
        End If
      Next

      Parent.Free()
      For i As Enums.Sides = Enums.Sides.Top To Enums.Sides.Bottom
        If Parent.HasChild(i) Then
          Parent(i).Free()
        End If
      Next
    End Sub

    Public Sub AllocateNeighbors()
      For i As Enums.Sides = Enums.Sides.Top To Enums.Sides.Bottom
        If HasChild(i) Then
          Child(i).Allocate()
        End If
      Next

      Parent.Allocate()
      For i As Enums.Sides = Enums.Sides.Top To Enums.Sides.Bottom
        If Parent.HasChild(i) Then
          Parent(i).Allocate()
        End If
      Next
    End Sub

    ''' <summary>
    ''' Length stays valid because both ends move together. Rectangle is recomputed only by
    ''' SetPoints and UpdateIndexPath.
    ''' </summary>
    Public Sub MoveX(ByRef newX As Integer)
      Index(0).X = newX
      Index(1).X = newX
    End Sub

    Public Sub MoveY(ByRef newY As Integer)
      Index(0).Y = newY
      Index(1).Y = newY
    End Sub


    ''' <summary>
    ''' Moves a path vertically by affecting only the Y value of the path 
    ''' </summary>
    ''' <param name="solution"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' The vertical path's ancestors (parent, children) are adusted according the new value
    ''' </remarks>
    Public Function MoveVertically(ByVal solution As Integer) As Boolean
      FreeNeighbors()
      MoveY(solution)
      AdjustNeighbors()
      AllocateNeighbors()

      Return True
    End Function


    ''' <summary>
    ''' The order matters. Neighbours are freed while they still hold their old coordinates,
    ''' AdjustNeighbors then reshapes them, and only then are cells taken again. This path is freed
    ''' and allocated as one of Parent's children, so Parent must be set.
    ''' </summary>
    Public Function MoveHorizontally(ByVal solution As Integer) As Boolean
      FreeNeighbors()
      MoveX(solution)
      AdjustNeighbors()
      AllocateNeighbors()
      Return True
    End Function

    Public Sub PrintConnectionError()
      If Parent IsNot OutputLinkManager.Root Then
        Parent.PrintConnectionError()
      End If
    End Sub

    Public Function Extract() As LinkPath
      If HasChild(Direction) AndAlso NumberOfChildren() = 1 Then
        Return ExecuteExtract()
      End If
      Return Me
    End Function

    ''' <summary>
    ''' An end on an input port blocks the merge, so the port keeps a path ending exactly there.
    ''' Otherwise the straight child is stretched back to this path's start and takes its place
    ''' under Parent.
    ''' </summary>
    Private Function ExecuteExtract() As LinkPath
      Dim endIndex As Point = GetEndIndexByDirection()
      If OutputLinkManager.InputPorts.ContainsKey(endIndex) Then
        Return Me
      End If
      Dim tmp As LinkPath = Child(Direction)
      tmp.SetPoints(GetStartIndexByDirection(), tmp.GetEndIndexByDirection, False)
      Unregister()
      If Parent IsNot Nothing Then
        tmp.Register(Parent)
      End If
      Return tmp
    End Function

    ''' <summary>
    ''' The slot opposite Direction is never counted.
    ''' </summary>
    Public Function NumberOfChildren() As Integer
      Dim result As Integer = 0
      For i As Enums.Sides = Enums.Sides.Top To Enums.Sides.Bottom
        If i <> GetDualDirection() AndAlso HasChild(i) Then
          result += 1
        End If
      Next
      Return result
    End Function

    ''' <summary>
    ''' Rebuilds grid indices top-down from stored display Points. This path starts at the port
    ''' location, and each child starts at its parent's end. Length is not recomputed.
    ''' </summary>
    Public Sub UpdateIndexPath()
      Point = OutputLinkManager.PortLocation()                                        ' Hote that index is computed thanks to height
      Index(0) = OutputLinkManager.Fields.GetIndexPoint(Point)
      Index(1) = Index(0)
      For i As Enums.Sides = Enums.Sides.Top To Enums.Sides.Bottom
        If HasChild(i) Then
          Child(i).UpdateIndexPath(Index(1))
        End If
      Next
    End Sub


    ''' <summary>
    ''' Right and Bottom children fill Index(0) from the parent end, while Left and Top fill
    ''' Index(1). This keeps Index(0) the smaller coordinate.
    ''' </summary>
    Public Sub UpdateIndexPath(ByVal newIndex As Point)
      Select Case Direction
        Case Enums.Sides.Right
          Index(0) = newIndex
          Index(1) = New Point(OutputLinkManager.Fields.GetIndexByValueWidth(Point.X), newIndex.Y)

        Case Enums.Sides.Bottom
          Index(0) = newIndex
          Index(1) = New Point(newIndex.X, OutputLinkManager.Fields.GetIndexByValueHeight(Point.Y))

        Case Enums.Sides.Left
          Index(1) = newIndex
          Index(0) = New Point(OutputLinkManager.Fields.GetIndexByValueWidth(Point.X), newIndex.Y)

        Case Enums.Sides.Top
          Index(1) = newIndex
          Index(0) = New Point(newIndex.X, OutputLinkManager.Fields.GetIndexByValueHeight(Point.Y))

      End Select
      m_Rectangle = PointManager.ConvertRectangleFFromLine(Index(0), Index(1), 0.3F)

      For i As Enums.Sides = Enums.Sides.Top To Enums.Sides.Bottom
        If HasChild(i) Then
          Child(i).UpdateIndexPath(GetEndIndexByDirection)
        End If
      Next
    End Sub

    ''' <summary>
    ''' Requires a vertical path whose Parent has only this child and which itself has only one
    ''' child. Parent and that child must point in opposite horizontal directions. uTurnLength is
    ''' the shorter horizontal leg: Parent Right with length 12 and child Left with length 7 give 7.
    ''' </summary>
    Public Function IsUTurnPath(ByRef uTurnLength As Integer) As Boolean

      If Not Type = PathType.Vertical OrElse Parent Is Nothing Then
        Return False
      End If

      Dim pChildren As List(Of LinkPath) = Parent.GetChildren()
      Dim myChildren As List(Of LinkPath) = GetChildren()

      If pChildren.Count <> 1 OrElse
        myChildren.Count <> 1 OrElse
        Not AreDualDirections(Parent.Direction, myChildren(0).Direction) OrElse
        Not IsVertical(Parent.Direction) Then
        Return False
      Else
        uTurnLength = Math.Min(Parent.Length, myChildren(0).Length)
        Return True
      End If

    End Function

    Friend Function GetChildren() As List(Of LinkPath)
      Dim result As New List(Of LinkPath)
      Dim dualDirection As Enums.Sides = GetDualDirection()
      For Each i As Enums.Sides In [Enum].GetValues(GetType(Enums.Sides))
        If i <> dualDirection AndAlso HasChild(i) Then
          result.Add(Child(i))
        End If
      Next
      Return result
    End Function

    Public Shared Function AreDualDirections(index1 As Enums.Sides, index2 As Enums.Sides) As Boolean
      Return GetDualDirection(index1) = index2
    End Function

    Public Overrides Function ToString() As String
      Dim childList As String = String.Empty
      For i As Enums.Sides = Enums.Sides.Top To Enums.Sides.Bottom
        If HasChild(i) Then
          childList &= i.ToString() & ","
        End If
      Next
      If Not String.IsNullOrEmpty(childList) Then
        childList = childList.Substring(0, childList.Length - 1)
      End If

      Dim pIndexes As String = String.Empty
      If Parent Is Nothing Then
        If Type = PathType.Point Then
          Return String.Format("{0}:{1} Children:{2}-[{3}]", "Root",
                               GetStartIndexByDirection().ToString(),
                               NumberOfChildren(), childList)
        Else
          Return String.Format("{0}:{1}-{4} Children:{2}-[{3}]",
                               Direction.ToString(),
                               GetStartIndexByDirection().ToString(),
                               NumberOfChildren(), childList,
                               GetEndIndexByDirection.ToString())
        End If
      Else
        If Parent Is OutputLinkManager.Root Then
          pIndexes = "Root: " & Parent.Index(0).ToString()
        Else
          pIndexes = String.Format("{0}: {1}-{2}",
                                   Parent.Direction.ToString(),
                                   Parent.GetStartIndexByDirection().ToString(),
                                   Parent.GetEndIndexByDirection().ToString())
        End If
        Return String.Format("{0}:{1}-{2} Registered: {5} Children:{3}-[{4}] Parent: {6}",
                             Direction.ToString(),
                             GetStartIndexByDirection().ToString(),
                             GetEndIndexByDirection().ToString(),
                             NumberOfChildren(), childList, Registered.ToString(), pIndexes)
      End If
    End Function

    ''' <summary>
    ''' U-turns shorter than 5 cells are skipped, since deltaLength would be 0 and the search would
    ''' have no room.
    ''' </summary>
    Public Sub OptimizingUturnPath(fields As Fields)
      Dim uTurnLength As Integer = 0
      If IsUTurnPath(uTurnLength) AndAlso uTurnLength >= (5) Then
        TryRemoveUTurnLength(uTurnLength, fields)
      End If
      For Each dir As Enums.Sides In [Enum].GetValues(GetType(Enums.Sides))
        If HasChild(dir) Then
          Child(dir).OptimizingUturnPath(fields)
        End If
      Next
    End Sub

    ''' <summary>
    ''' Tries to pull a U-turn in by up to 4/5 of its shorter leg. Example: uTurnLength=20 gives
    ''' deltaLength=4. With Parent going Right and Parent.Index(1).X=50, columns 34 to 46 (13 tries)
    ''' are scanned, and the first free column moves the path. IsUTurnPath lets only Left or Right
    ''' parents through.
    ''' </summary>
    Private Sub TryRemoveUTurnLength(ByVal uTurnLength As Integer, ByVal grid As Fields)
      Dim deltaLength As Integer = (uTurnLength \ 5)
      Dim gChild As LinkPath = GetChildren()(0)

      Dim startY As Integer = Index(0).Y
      Dim endY As Integer = Index(1).Y
      Dim sign As Integer, start As Integer
      Select Case Parent.Direction
        Case Enums.Sides.Left
          start = Parent.Index(0).X + 4 * deltaLength
          sign = -1
        Case Enums.Sides.Right
          start = Parent.Index(1).X - 4 * deltaLength
          sign = +1
      End Select

      For i As Integer = 0 To (3 * deltaLength)
        If grid.IsVerticalAvailable(start, startY, endY, True) Then
          MoveHorizontally(start)
          Return
        End If
        start += sign
      Next
    End Sub
  End Class
End Namespace
