' Abstract chart sample holding X and Y, plus Next and Previous links that the search methods walk
' to find the point nearest a given X. These searches assume the links run in ascending X order.
' Invalid is computed from Y once, at construction. Subclasses supply CopyTo and GetDisplayName;
' CopyToStepPoint reuses CopyTo with a rounded Y, so the copy keeps the subclass type.
Namespace Graphics.TrendLog
  Public MustInherit Class LogPoint
    #Region " Fields "
    Private m_X As Single
    Private m_Y As Single
    Private m_Invalid As Boolean
    Public Const PointBound As Single = 2.0F
    #End Region

    #Region " Properties "
    Public ReadOnly Property Invalid As Boolean
      Get
        Return Me.m_Invalid
      End Get
    End Property

    ''' <summary>
    ''' Neither link is set here; whoever builds the sequence must wire both directions.
    ''' </summary>
    Public Property [Next] As LogPoint

    Public Property Previous As LogPoint

    Public Property X() As Single
      Get
        Return Me.m_X
      End Get
      Set(ByVal value As Single)
        Me.m_X = value
      End Set
    End Property

    Public Property Y() As Single
      Get
        Return Me.m_Y
      End Get
      Set(ByVal value As Single)
        Me.m_Y = value
      End Set
    End Property
    #End Region

    Protected Sub New(ByVal x As Single, ByVal y As Single)
      MyBase.New()
      Me.X = x
      Me.Y = y
      ' Invalid is fixed at this point, so assigning Y later does not update it.
      Me.m_Invalid = Not Tools.Manager.IsValid(y)
    End Sub

    Public MustOverride Function GetDisplayName(ByVal format As String) As String

    Public MustOverride Function CopyTo(x As Single, y As Single) As LogPoint

    #Region " Public Functions "
    Public Function GetDrawingPoint() As PointF
      Return New PointF(Me.X, Me.Y)
    End Function

    Public Function GetBooleanPoint() As PointF
      ' Any Y above zero maps to 1 and everything else to 0, including NaN, because NaN > 0 is
      ' false.
      If Me.Y > 0 Then
        Return New Point(Me.X, 1)
      Else
        Return New Point(Me.X, 0)
      End If
    End Function

    Public Function GetStepPoint() As PointF
      Return GetStepPoint(X, Y)
    End Function

    Public Shared Function GetStepPoint(value As PointF) As PointF
      Return GetStepPoint(value.X, value.Y)
    End Function

    Public Shared Function GetStepPoint(x As Single, y As Single) As PointF
      Return New PointF(x, GetStepValue(y))
    End Function

    Public Shared Function GetStepValue(value As Single) As Single
      ' Math.Round uses round-half-to-even, so 2.5 becomes 2 and 3.5 becomes 4.
      Return Math.Round(value)
    End Function

    Public Function CopyToStepPoint() As LogPoint
      Return CopyTo(X, GetStepValue(Y))
    End Function


    #End Region

    #Region " Static Functions "
    Public Shared Function ConvertToPoint(ByVal value As DataPointCollection) As List(Of PointF)
      Dim returnValue As List(Of PointF) = New List(Of PointF)
      For Each item As LogPoint In value
        returnValue.Add(item.GetDrawingPoint)
      Next
      Return returnValue
    End Function

    Public Shared Function GetPointZone(ByVal value As PointF, ByRef bound As Single) As PointF()
      ' A VB array bound of 1 gives two corners; value (10,20) with bound 2 yields (8,18) and
      ' (12,22).
      Dim returnValue() As PointF = New PointF(1) {}
      returnValue(0) = New PointF(value.X - bound, value.Y - bound)
      returnValue(1) = New PointF(value.X + bound, value.Y + bound)
      Return returnValue
    End Function

    Public Shared Function GetPointBounds(ByVal value As PointF, ByRef bound As Single) As RectangleF
      Dim points() As PointF = GetPointZone(value, bound)
      ' The rectangle is 2 * bound wide and high, starting at the lower corner.
      Dim rect As RectangleF = New RectangleF(points(0).X, points(0).Y, points(1).X - points(0).X, points(1).Y - points(0).Y)
      Return PlanMapInfo.ConvertRectangle(rect)
    End Function

    #End Region

    #Region " Search algorithm "
    Public Function SearchInRelationship(ByVal value As Single, ByVal epsilon As Single) As LogPoint
      'on regarde si la valure est plus petite ou plus grande
      If Me.Next IsNot Nothing AndAlso Math.Abs(value - Me.X) > Math.Abs(value - Me.Next.X) Then 'plus grande
        Return Me.Next.SearchInNext(value, epsilon)
      ElseIf Me.Previous IsNot Nothing AndAlso Math.Abs(value - Me.X) > Math.Abs(value - Me.Previous.X) Then 'plus petite
        Return Me.Previous.SearchInPrevious(value, epsilon)
      Else 'égale
        Return Me
      End If
    End Function

    Public Function GetItemByRelationship(value As Single, epsilon As Single) As LogPoint
      Select Case value
        ' Unlike SearchInRelationship, the direction here comes from comparing value with X, not
        ' from distances.
        Case Is < Me.X
          Return SearchInPrevious(value, epsilon)
        Case Is > Me.X
          Return SearchInNext(value, epsilon)
        Case Else
          Return Me
      End Select
    End Function

    Protected Function SearchInNext(ByVal value As Single, ByVal epsilon As Single) As LogPoint
      If Me.Next Is Nothing Then
        ' Epsilon is only consulted at the end of the chain: with last X = 10 and epsilon 1, value
        ' 10.5 returns this point and 12 returns Nothing.
        Return IIf(Math.Abs(Me.X - value) < epsilon, Me, Nothing)
      Else
        Select Case value
          Case Is <= Me.Next.X
            ' Once value lies between this X and Next.X, the nearer of the two wins, and a tie
            ' keeps this point: X 4, Next 6, value 5 returns Me.
            Return IIf(Math.Abs(Me.X - value) <= Math.Abs(Me.Next.X - value), Me, Me.Next)
          Case Else
            Return Me.Next.SearchInNext(value, epsilon)
        End Select
      End If
    End Function

    Protected Function SearchInPrevious(ByVal value As Single, ByVal epsilon As Single) As LogPoint
      If Me.Previous Is Nothing Then
        Return IIf(Math.Abs(Me.X - value) < epsilon, Me, Nothing)
      Else
        Select Case value
          Case Is >= Me.Previous.X
            ' Mirror of SearchInNext; a tie again keeps the current point, here the higher-X one.
            Return IIf(Math.Abs(Me.X - value) <= Math.Abs(Me.Previous.X - value), Me, Me.Previous)
          Case Else
            Return Me.Previous.SearchInPrevious(value, epsilon)
        End Select
      End If
    End Function
    #End Region

#Region " Public override functions "
    Public Overrides Function ToString() As String
      ' Produces text like "X:1, Y:2 (NumericLogPoint)".
      Return String.Format("X:{0}, Y:{1} ({2})", Me.X, Me.Y, Me.GetType().Name)
    End Function

    #End Region
  End Class
End Namespace
