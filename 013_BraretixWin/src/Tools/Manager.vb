' Shared helpers for the trend-log graphics: reading the display DPI through GDI, setting private
' backing fields by reflection with NLog logging of failures, blending colors, building and
' drawing point markers, and looking up enum members and their attributes. ScalePixelPerPoint and
' Logger are the shared state; ScalePixelPerPoint keeps its 3/4 default until SetDpiScale runs and
' reads the screen. DrawPointPattern picks a shape and passes the vertex arrays from GetDiamant,
' GetSquare, GetPiramid and GetTriangle to GDI+ polygon calls. GetEnumItemAttribute relies on
' GetFieldAttribute and falls back to a new attribute built from the enum text.
Imports System.Runtime.InteropServices
Imports Braretix.Win.Graphics.TrendLog
Imports Braretix.Win.Graphics.TrendLog.Events

Namespace Tools
Public NotInheritable Class Manager

    <DllImport("Gdi32.dll")> Private Shared Function GetDeviceCaps(ByVal hDC As IntPtr, ByVal nIndex As Integer) As Integer
    End Function

    <DllImport("Gdi32.dll")> Private Shared Function CreateDC(ByVal lpszDriver As String, ByVal lpszDeviceName As String, ByVal lpszOutput As String, ByVal devMode As IntPtr) As IntPtr
    End Function

    <DllImport("Gdi32.dll")> Private Shared Function DeleteDC(ByVal hDC As IntPtr) As Boolean
    End Function

    Private Const LOGPIXELSX As Integer = &H58
    Private Const LOGPIXELSY As Integer = &H5A

    Private Const PointPerInch As Integer = 72

    Private Shared Function DPIX() As Integer
        Return DPI(LOGPIXELSX)
    End Function

    Private Shared Function DPIY() As Integer
        Return DPI(LOGPIXELSY)
    End Function

    ''' <summary>
    ''' Opens a device context for the whole display, reads the requested capability, and deletes
    ''' the context in Finally so the handle is released even if the query throws.
    ''' </summary>
    Private Shared Function DPI(ByVal logPixelOrientation As Integer) As Integer
        Dim hDC As IntPtr = CreateDC("DISPLAY", Nothing, Nothing, IntPtr.Zero)
        Try
            Return GetDeviceCaps(hDC, logPixelOrientation)
        Finally
            DeleteDC(hDC)
        End Try
    End Function

    ''' <summary>Sets the standard number of pixels per point based on the screen resolution.</summary>
    Friend Shared Sub SetDpiScale()
        ' DPIX is read twice, and each read opens its own display context. The division of two
        ' Integers with / gives a Double: 96 DPI gives 72 / 96 = 0.75 and 120 DPI gives 0.6. A
        ' zero or negative reading leaves the previous scale as it is.
        If DPIX() > 0 Then ScalePixelPerPoint = PointPerInch / DPIX()
    End Sub

    Friend Shared Property Logger As NLog.Logger = NLog.LogManager.GetLogger("Graphics.TrendLog")

    ''' <summary>
    ''' Same as 72 / 96, so a 96-DPI display gives the same scale whether or not SetDpiScale has
    ''' run.
    ''' </summary>
    Friend Shared Property ScalePixelPerPoint As Double = 3 / 4

    ''' <summary>Sets the m_name variable to the corresponding value in a method that is called by a property's Set accessor.</summary>
    ''' <param name="reference">A reference to the backing field variable of the member.</param>
    ''' <param name="value">The value to set to the reference.</param>
    ''' <param name="name">The name of the property.</param>
    ''' <returns>True if the property is changed; otherwise, false.</returns>
    Friend Shared Function OnPropertyChanging(Of T)(ByVal owner As T, ByVal reference As Object, ByVal value As Object, ByVal name As String) As Boolean
        Dim ex As Exception = Nothing
        Try
            ' Equal values write nothing and fall through to return False, so callers can use the
            ' result to decide whether to raise a change notification.
            If Not Manager.IsEqualTo(reference, value) Then
                ' Looks up a non-public instance field named m_ plus the property name on the type
                ' argument T, not on the runtime type of owner, so a property Foo needs a field
                ' m_Foo declared on T itself.
                GetType(T).InvokeMember(String.Concat("m_", name), Reflection.BindingFlags.SetField Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance,
                                            Nothing, owner, New Object() {value})
                Return True
            End If
        Catch ex
        End Try
        ' Every exception, including a missing field or a type mismatch, is logged rather than
        ' rethrown, and the method returns False. If building the detailed message fails, for
        ' example because reference or value is Nothing, the shorter message without values is
        ' logged instead.
        If ex IsNot Nothing Then
            Try
                Manager.Logger.Error(String.Format("An error occured while changing the property '{0}' from '{1}' to '{2}' (the owner type: {3}).", name, reference.ToString(), value.ToString(), owner.ToString()), ex)
            Catch ex2 As Exception
                Manager.Logger.Error(String.Format("An error occured while changing the property '{0}'.", name), ex)
            End Try
        End If
        Return False
    End Function

#Region "Graphics"

    Private Shared Function IsEqualTo(ByVal value1 As Object, ByVal value2 As Object) As Boolean
        ' Two Nothing values count as equal. Otherwise the first value's Equals decides.
        If value1 Is Nothing Then Return value2 Is Nothing
        Return value1.Equals(value2)
    End Function

    ''' <summary>
    ''' Does nothing for Nothing or for objects that do not implement IDisposable, so callers can
    ''' pass any field without checking it first.
    ''' </summary>
    Friend Shared Sub Dispose(ByVal value As Object)
        If value IsNot Nothing Then
            Dim disposable As IDisposable = TryCast(value, IDisposable)
            If disposable IsNot Nothing Then disposable.Dispose()
        End If
    End Sub

    ''' <summary>Gets the gradient between two colors based on a coefficient is a value. If the coefficient equals 0 then the first color is returned, if the coefficient equals 1 then the second color is returned. The coefficient must, otherwise, be a value between 0 and 1.</summary>
    Friend Shared Function GetGradientColor(ByVal value As Color, ByVal dualColor As Color, ByVal coef As Double) As Color
        ' Each channel is a linear blend, and the result is always opaque because alpha is not
        ' carried over. For example, R 0 to 200 with coef 0.3 gives 60. A coef outside 0 to 1 can
        ' push a channel outside 0 to 255, which Color.FromArgb rejects.
        Return Color.FromArgb(CInt(dualColor.R * coef + value.R * (1 - coef)), CInt(dualColor.G * coef + value.G * (1 - coef)), CInt(dualColor.B * coef + value.B * (1 - coef)))
    End Function

    ''' <summary>Gets the gradient between the color and the background color that almost turns into white.</summary>
    Friend Shared Function GetGradientColor(ByVal value As Color, ByVal backColor As Color) As Color
        ' First mixes 60% background with 40% white, then keeps 70% of the color. For a red color
        ' on a black background, the mix is (102,102,102) and the result is (209,31,31).
        Dim dualColor As Color = GetGradientColor(Color.White, backColor, 0.6)
        Return GetGradientColor(value, dualColor, 0.3)
    End Function

    ''' <summary>Gets whether a value is still valid for a graphic representation in pixels. If the value is not valid, a point representation must not be used because it can raise an overflow exception.</summary>
    Friend Shared Function IsValid(ByVal value As Single) As Boolean
        ' Comparisons with NaN are always false, and infinities lie outside the finite range, so
        ' this returns False exactly for NaN and both infinities.
        If value >= Single.MinValue AndAlso value <= Single.MaxValue Then Return True
        Return False
    End Function

    Public Shared Function GetEnumItemAttribute(ByVal value As Object) As EnumItemAttribute
        Dim itemAttribute As EnumItemAttribute = Manager.GetFieldAttribute(Of EnumItemAttribute)(value)
        If itemAttribute Is Nothing Then
            ' Without a decorated field, the attribute is built from the value and its ToString
            ' text, so every enum value still gets a display item.
            itemAttribute = New EnumItemAttribute(value, value.ToString())
        End If
        Return itemAttribute
    End Function

    Friend Shared Function GetFieldAttribute(Of T As Attribute)(ByVal value As Object) As T
        ' Relies on ToString giving a member name. An undefined numeric value or a combination of
        ' flags gives text that is not a public field name, so the result is Nothing. Only the
        ' first matching attribute is returned.
        Dim field As Reflection.FieldInfo = value.GetType().GetField(value.ToString())
        If (field Is Nothing) Then Return Nothing
        Dim arrAttribute() As Attribute = Attribute.GetCustomAttributes(field, GetType(T))
        If (arrAttribute IsNot Nothing AndAlso arrAttribute.Length > 0) Then Return TryCast(arrAttribute(0), T)
        Return Nothing
    End Function

    Public Shared Sub DrawPointPattern(ByVal g As System.Drawing.Graphics, ByVal location As PointF, ByVal length As Single, ByVal shape As SeriesPointPattern, ByVal pen As Pen, ByVal backColorBrush As Brush)
        ' Filled shapes are first painted with the background brush and then outlined, so the
        ' marker hides any line drawn beneath it. Each shape adds its own padding to length, and
        ' shapes not listed here draw nothing.
        Select Case shape
            Case SeriesPointPattern.AntiTriangle
                Dim dim1 As PointF() = Manager.GetPiramid(location.X, location.Y, CInt(length + 2))
                g.FillPolygon(backColorBrush, dim1)
                g.DrawPolygon(pen, dim1)

            Case SeriesPointPattern.Circle
                Dim rect As Rectangle = Rectangle.Round(LogPoint.GetPointBounds(location, length + 1))
                g.FillEllipse(backColorBrush, rect)
                g.DrawEllipse(pen, rect)

            Case SeriesPointPattern.Diamant
                Dim dim1 As PointF() = Manager.GetDiamant(location.X, location.Y, CInt(length + 2))
                g.FillPolygon(backColorBrush, dim1)
                g.DrawPolygon(pen, dim1)

            Case SeriesPointPattern.Square
                Dim dim1 As PointF() = Manager.GetSquare(location.X, location.Y, CInt(length + 1))
                g.FillPolygon(backColorBrush, dim1)
                g.DrawPolygon(pen, dim1)

            Case SeriesPointPattern.Star
                Manager.DrawStar(g, pen, location.X, location.Y, CInt(length + 2))

            Case SeriesPointPattern.Triangle
                ' Triangle, Star and Hexagon are outline only, so lines behind them stay visible.
                g.DrawPolygon(pen, Manager.GetTriangle(location.X, location.Y, CInt(length + 2)))

            Case SeriesPointPattern.Hexagon
                ' No padding is added here because DrawHexagon adds 3 itself.
                Manager.DrawHexagon(g, pen, location.X, location.Y, CInt(length))

        End Select
    End Sub

    Public Shared Sub DrawHexagon(ByVal g As System.Drawing.Graphics, ByVal pen As Pen, ByVal X As Single, ByVal Y As Single, ByVal length As Integer)
        ' An upward and a downward triangle of the same size overlap to form the six-pointed
        ' outline.
        g.DrawPolygon(pen, Manager.GetTriangle(X, Y, length + 3))
        g.DrawPolygon(pen, Manager.GetPiramid(X, Y, length + 3))
    End Sub

    Public Shared Sub DrawStar(ByVal g As System.Drawing.Graphics, ByVal pen As Pen, ByVal X As Single, ByVal Y As Single, ByVal length As Integer)
        g.DrawLine(pen, New PointF(X - length, Y), New PointF(X + length, Y))
        g.DrawLine(pen, New PointF(X, Y - length), New PointF(X, Y + length))
        ' The diagonals use an offset one pixel smaller on each axis than the straight arms.
        length -= 1
        g.DrawLine(pen, New PointF(X - length, Y - length), New PointF(X + length, Y + length))
        g.DrawLine(pen, New PointF(X + length, Y - length), New PointF(X - length, Y + length))
    End Sub

    Public Shared Function GetDiamant(ByVal X As Single, ByVal Y As Single, ByVal length As Integer) As PointF()
        Dim arr(3) As PointF
        ' Vertices go left, top, right, bottom, each length pixels from the center.
        arr(0) = New PointF(X - length, Y)
        arr(1) = New PointF(X, Y - length)
        arr(2) = New PointF(X + length, Y)
        arr(3) = New PointF(X, Y + length)
        Return arr
    End Function

    Public Shared Function GetSquare(ByVal X As Single, ByVal Y As Single, ByVal length As Integer) As PointF()
        Dim arr(3) As PointF
        ' The corners run top-left, top-right, bottom-right, bottom-left with screen Y growing
        ' downward. DrawInvalidPoint relies on this order when it joins opposite corners.
        arr(0) = New PointF(X - length, Y - length)
        arr(1) = New PointF(X + length, Y - length)
        arr(2) = New PointF(X + length, Y + length)
        arr(3) = New PointF(X - length, Y + length)
        Return arr
    End Function

    Public Shared Function GetPiramid(ByVal X As Single, ByVal Y As Single, ByVal length As Integer) As PointF()
        Dim arr(2) As PointF
        ' The apex points down and the base sits half a length above the center. Length / 2 is a
        ' Double, so length 5 puts the base at Y - 2.5.
        arr(0) = New PointF(X, Y + length)
        arr(1) = New PointF(X - length, CSng(Y - (length / 2)))
        arr(2) = New PointF(X + length, CSng(Y - (length / 2)))
        Return arr
    End Function

    Public Shared Function GetTriangle(ByVal X As Single, ByVal Y As Single, ByVal length As Integer) As PointF()
        Dim arr(2) As PointF
        ' Mirror of GetPiramid: the apex points up and the base sits half a length below the
        ' center.
        arr(0) = New PointF(X, Y - length)
        arr(1) = New PointF(X - length, CSng(Y + (length / 2)))
        arr(2) = New PointF(X + length, CSng(Y + (length / 2)))
        Return arr
    End Function

    Public Shared Function DrawInvalidPoint(ByVal g As System.Drawing.Graphics, ByVal location As PointF, ByVal brush As Brush, ByVal backBrush As Brush, ByVal pen As Pen, ByVal thickness As Integer, ByVal mode As InvalidPointMode) As RectangleF
        ' The filled area uses a larger size (thickness + 5) than the cross (thickness + 3) so
        ' that the cleared background surrounds the X. Only the X mode draws lines. Any other mode
        ' just clears the area, and the cleared bounds are returned.
        Dim points As PointF() = GetSquare(location.X, location.Y, thickness + 3)
        Dim bounds As RectangleF = LogPoint.GetPointBounds(location, thickness + 5)
        g.FillRectangle(backBrush, Rectangle.Round(bounds))
        If mode = InvalidPointMode.X Then
            g.DrawLine(pen, points(0), points(2))
            g.DrawLine(pen, points(1), points(3))
        End If
        Return bounds
    End Function

    Public Shared Function OnSortLogPoints(ByVal memberX As LogPoint, ByVal memberY As LogPoint) As Integer
        ' Orders points by ascending X for use as a Comparison. Equal X gives 0, and List.Sort
        ' does not keep the original order of such points.
        Select Case memberX.X
            Case Is < memberY.X
                Return -1
            Case Is = memberY.X
                Return 0
            Case Else
                Return 1
        End Select
    End Function

    Friend Shared Function GetPropertyOnText(ByVal e As PropertyChangedArgs, ParamArray reference As String()) As String
        ' ToString is called on the owner and on both values, so none of them may be Nothing.
        Dim txt As String = String.Format("{4} {0} changed from {1} to {2} at {3} | ", e.PropertyName, e.OldPropertyValue.ToString(),
                                          e.NewPropertyValue.ToString(), Date.Now.ToString("HH:mm:ss"), e.Owner.ToString())
        If reference IsNot Nothing AndAlso reference.Length > 0 Then
            ' Reads reference as name/value pairs. Integer division drops an unpaired last
            ' element, so {"a","1","b"} adds only "a = 1; ".
            For i As Integer = 0 To reference.Length \ 2 - 1
                txt &= String.Format("{0} = {1}; ", reference(i * 2), reference(i * 2 + 1))
            Next
        End If
        Return txt
    End Function

#End Region

    Public Shared Function IsEnumMemberName(Of T)(ByVal value As String) As Boolean
        For Each member As String In [Enum].GetNames(GetType(T))
            ' Matching ignores case by lowering both sides, so "red" matches a member named Red.
            If member.ToLower().Equals(value.ToLower()) Then Return True
        Next
        Return False
    End Function

    Public Shared Function GetEnumMember(Of T)(ByVal value As String) As T
        For Each member As T In [Enum].GetValues(GetType(T))
            If member.ToString().ToLower().Equals(value.ToLower()) Then Return member
        Next
        ' With no match this returns the default of T, which for an enum is its zero value, so a
        ' miss looks the same as a member with value 0.
        Return Nothing
    End Function

End Class
End Namespace
