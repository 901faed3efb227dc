' Builds GDI+ outlines whose corners are replaced by quarter-circle arcs. MakeGraphicsPathWithArc
' walks a polyline three points at a time. For each corner, GetArcLength picks a size that fits
' both neighbouring segments and GetDirection classifies the turn; only right-angle turns between
' horizontal and vertical segments get an arc, and every other corner gets plain lines. A running
' start point carries the end of each arc into the next segment. MakeRoundRectangle and
' GetRoundRectangle feed it a rectangle outline that begins and ends at the middle of the left
' edge, so all four corners are rounded.
Imports Braretix.Gpl.Graphics.Edit.Enums

Namespace Shapes
    Public NotInheritable Class GraphicShapeMaker


#Region "Interceptor shape"


        ''' <summary>
        ''' Returns a new path that the caller owns and must dispose; the integer Rectangle widens
        ''' to RectangleF for MakeRoundRectangle.
        ''' </summary>
        Public Shared Function GetRoundRectangle(rect As Rectangle) As Drawing2D.GraphicsPath
            Dim GDIPATH As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath()
            MakeRoundRectangle(rect, GDIPATH)
            Return GDIPATH
        End Function

        ''' <summary>
        ''' Appends to the given path instead of replacing its contents, with the arc length at each
        ''' corner capped at 16.
        ''' </summary>
        Public Shared Sub MakeRoundRectangle(rect As RectangleF, path As Drawing2D.GraphicsPath)

            '0 end Figure
            path.CloseAllFigures()

            '1 Create Point in the Edge
            Dim Pi As PointF = New PointF(rect.X, rect.Y + rect.Height \ 2)

            ' Example for (0, 0, 100, 50): the points are (0,25), (0,0), (100,0), (100,50),
            ' (0,50), (0,25); the top-left corner has neighbours 25 and 100 away, so its length is
            ' capped to 16 and it becomes a line to (0,8) and an arc ending at (8,0).
            MakeGraphicsPathWithArc(New PointF() _
                              {Pi,
                               New PointF(rect.X, rect.Y),
                               New PointF(rect.X + rect.Width, rect.Y),
                               New PointF(rect.X + rect.Width, rect.Y + rect.Height),
                               New PointF(rect.X, rect.Y + rect.Height), Pi}, path, 16)

        End Sub

        ''' <summary>
        ''' With Nothing or fewer than two points the path is left unchanged; with exactly two a
        ''' single line is added.
        ''' </summary>
        Public Shared Sub MakeGraphicsPathWithArc(ByVal points() As PointF, ByVal path As Drawing2D.GraphicsPath, ByVal defaultArcLength As Integer)
            Dim length As Integer
            Dim length2 As Integer
            ' FPs is where the next line segment starts: points(0) at first, then the end of the
            ' latest arc or the last sharp corner.
            Dim FPs As PointF
            Dim FPp As PointF
            Dim FPm As PointF
            Dim FPe As PointF
            Dim Ld As Directions
            Dim Gr As RectangleF

            If Not points Is Nothing AndAlso points.GetUpperBound(0) >= 1 Then

                Select Case points.GetUpperBound(0)
                    Case Is > 1

                        FPs = points(0)
                        For k As Integer = 2 To points.GetUpperBound(0)

                            'iniciamos
                            FPp = points(k - 2)
                            ' FPp, FPm and FPe are the previous point, the corner and the next
                            ' point of the current triple.
                            FPm = points(k - 1)
                            FPe = points(k)

                            'obtenemos el largo
                            length = GetArcLength(FPp, FPm, FPe, defaultArcLength)
                            'si es mayor a 1
                            If length > 1 Then

                                'creamos la longitud
                                length2 = length \ 2
                                'obtenemos la direccion
                                Ld = GetDirection(FPp, FPm, FPe)

                                ' The arc's bounding square has side length, so its radius is
                                ' length2. Each case draws a line from FPs to the tangent point
                                ' length2 before the corner, sweeps 90 degrees to the tangent
                                ' point length2 after it, and moves FPs there. Example: SouthEst
                                ' at (0,0) with length 16 uses square (0,0,16,16), starts at angle
                                ' 180 at (0,8) and ends at 270 at (8,0).
                                Select Case Ld

                                    Case Directions.EstNorth
                                        Gr = New RectangleF(New PointF(FPm.X, FPm.Y - length), New Size(length, length))
                                        path.AddLine(FPs, New PointF(FPm.X + length2, FPm.Y))
                                        path.AddArc(Gr, 90, 90)
                                        'hacemos punto de inicio
                                        FPs = New PointF(FPm.X, FPm.Y - length2)

                                    Case Directions.EstSouth
                                        Gr = New RectangleF(New PointF(FPm.X, FPm.Y), New Size(length, length))
                                        path.AddLine(FPs, New PointF(FPm.X + length2, FPm.Y))
                                        path.AddArc(Gr, 270, -90)
                                        'hacemos punto de inicio
                                        FPs = New PointF(FPm.X, FPm.Y + length2)

                                    Case Directions.NorthEst
                                        Gr = New RectangleF(New PointF(FPm.X, FPm.Y - length), New Size(length, length))
                                        path.AddLine(FPs, New PointF(FPm.X, FPm.Y - length2))
                                        path.AddArc(Gr, 180, -90)
                                        'hacemos punto de inicio
                                        FPs = New PointF(FPm.X + length2, FPm.Y)

                                    Case Directions.NorthWest
                                        Gr = New RectangleF(New PointF(FPm.X - length, FPm.Y - length), New Size(length, length))
                                        path.AddLine(FPs, New PointF(FPm.X, FPm.Y - length2))
                                        path.AddArc(Gr, 0, 90)
                                        'hacemos punto de inicio
                                        FPs = New PointF(FPm.X - length2, FPm.Y)

                                    Case Directions.SouthEst
                                        Gr = New RectangleF(New PointF(FPm.X, FPm.Y), New Size(length, length))
                                        path.AddLine(FPs, New PointF(FPm.X, FPm.Y + length2))
                                        path.AddArc(Gr, 180, 90)
                                        'hacemos punto de inicio
                                        FPs = New PointF(FPm.X + length2, FPm.Y)

                                    Case Directions.SouthWest
                                        Gr = New RectangleF(New PointF(FPm.X - length, FPm.Y), New Size(length, length))
                                        path.AddLine(FPs, New PointF(FPm.X, FPm.Y + length2))
                                        path.AddArc(Gr, 0, -90)
                                        'hacemos punto de inicio
                                        FPs = New PointF(FPm.X - length2, FPm.Y)

                                    Case Directions.WestNorth
                                        Gr = New RectangleF(New PointF(FPm.X - length, FPm.Y - length), New Size(length, length))
                                        path.AddLine(FPs, New PointF(FPm.X - length2, FPm.Y))
                                        path.AddArc(Gr, 90, -90)
                                        'hacemos punto de inicio
                                        FPs = New PointF(FPm.X, FPm.Y - length2)

                                    Case Directions.WestSouth
                                        Gr = New RectangleF(New PointF(FPm.X - length, FPm.Y), New Size(length, length))
                                        path.AddLine(FPs, New PointF(FPm.X - length2, FPm.Y))
                                        path.AddArc(Gr, 270, 90)
                                        'hacemos punto de inicio
                                        FPs = New PointF(FPm.X, FPm.Y + length2)


                                    ' Straight continuations and NoValid land here and keep the
                                    ' corner sharp; when the first two points of the triple
                                    ' coincide nothing is added, so duplicate points make no
                                    ' zero-length lines.
                                    Case Else
                                        If FPp.Equals(FPm) = False Then
                                            path.AddLine(FPs, FPm)
                                            FPs = FPm
                                        End If

                                End Select
                            Else
                                ' Corners whose length came back as 0 or 1 are drawn sharp, with
                                ' the same duplicate-point skip.
                                If FPp.Equals(FPm) = False Then
                                    path.AddLine(FPs, FPm)
                                    FPs = FPm
                                End If
                            End If
                        Next

                        ' The loop ends at the last corner, so this adds the segment from the last
                        ' tangent point or corner to the final point.
                        path.AddLine(FPs, points(points.GetUpperBound(0)))

                    Case 1
                        For index As Integer = points.GetLowerBound(0) + 1 To points.GetUpperBound(0)
                            path.AddLine(points(index - 1), points(index))
                        Next

                End Select

            End If
        End Sub


        ''' <summary>
        ''' Classifies the turn at PM from the integer-rounded steps PM−PS and PE−PM. A named value
        ''' is returned only when both steps are axis-aligned and non-zero, which is a right-angle
        ''' turn or a straight continuation. Diagonal steps, zero-length steps and reversals fall
        ''' through to NoValid. Example: steps (0,−25) then (100,0) give SouthEst.
        ''' </summary>
        Friend Shared Function GetDirection(PS As PointF, PM As PointF, PE As PointF) As Directions
            Dim P1 = New Point(CInt(PM.X - PS.X), CInt(PM.Y - PS.Y))
            Dim P2 = New Point(CInt(PE.X - PM.X), CInt(PE.Y - PM.Y))

            Select Case P1.X
                Case Is < 0
                    If P1.Y = 0 Then
                        Select Case P2.Y
                            Case Is < 0
                                If P2.X = 0 Then
                                    Return Directions.EstNorth
                                End If
                            Case Is > 0
                                If P2.X = 0 Then
                                    Return Directions.EstSouth
                                End If
                            Case Else
                                If P2.X < 0 Then
                                    Return Directions.EstWest
                                End If
                        End Select
                    End If
                Case Is > 0
                    If P1.Y = 0 Then
                        Select Case P2.Y
                            Case Is < 0
                                If P2.X = 0 Then
                                    Return Directions.WestNorth
                                End If
                            Case Is > 0
                                If P2.X = 0 Then
                                    Return Directions.WestSouth
                                End If
                            Case Else
                                If P2.X > 0 Then
                                    Return Directions.WestEst
                                End If
                        End Select
                    End If
                Case Else
                    Select Case P1.Y
                        Case Is < 0
                            Select Case P2.X
                                Case Is < 0
                                    If P2.Y = 0 Then
                                        Return Directions.SouthWest
                                    End If
                                Case Is > 0
                                    If P2.Y = 0 Then
                                        Return Directions.SouthEst
                                    End If
                                Case Else
                                    If P2.Y < 0 Then
                                        Return Directions.SouthNorth
                                    End If
                            End Select
                        Case Is > 0
                            Select Case P2.X
                                Case Is < 0
                                    If P2.Y = 0 Then
                                        Return Directions.NorthWest
                                    End If
                                Case Is > 0
                                    If P2.Y = 0 Then
                                        Return Directions.NorthEst
                                    End If
                                Case Else
                                    If P2.Y > 0 Then
                                        Return Directions.NorthSouth
                                    End If
                            End Select

                    End Select
            End Select
            Return Directions.NoValid
        End Function

        ''' <summary>
        ''' Takes the Manhattan distance from the corner to each neighbour and keeps the shorter
        ''' one, so half of it cannot pass either neighbouring point. It caps that value at
        ''' defaultLength and otherwise rounds an odd value down to even, so halving it is exact.
        ''' Examples: 25 and 100 with cap 16 give 16; 7 and 30 give 6; 1 gives 0, which the caller
        ''' draws as a sharp corner.
        ''' </summary>
        Private Shared Function GetArcLength(ps As PointF, pm As PointF, pe As PointF, defaultLength As Integer) As Integer
            Dim arcLength As Integer = CInt(Math.Abs(ps.X - pm.X) + Math.Abs(ps.Y - pm.Y))
            Dim arcLength2 As Integer = CInt(Math.Abs(pe.X - pm.X) + Math.Abs(pe.Y - pm.Y))
            arcLength = IIf(arcLength < arcLength2, arcLength, arcLength2)

            ' The cap is returned as given, so only an odd defaultLength could yield an odd
            ' length.
            If arcLength > defaultLength Then
                Return defaultLength
            End If

            If arcLength Mod 2 > 0 Then
                Return arcLength - 1
            Else
                Return arcLength
            End If

        End Function

#End Region

    End Class

End Namespace
