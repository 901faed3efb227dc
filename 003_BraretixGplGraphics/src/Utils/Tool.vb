' Static comparison helpers: two orderings of shapes by position that return the GreaterThan,
' LessThan or EqualTo constants, usable as a Comparison for sorting, and an overlap test for
' integer ranges.
Imports Braretix.Gpl.Graphics.Shapes

Namespace Utils
Public MustInherit Class Tool
    Public Const GreaterThan As Integer = 1

    Public Const LessThan As Integer = -1

    Public Const EqualTo As Integer = 0

    ''' <summary>
    ''' Row-major order: Y decides first and X only breaks ties, so a shape at (50,10) sorts before
    ''' one at (0,20).
    ''' </summary>
    Public Shared Function CompareShapesOnLocation(x As Shape, y As Shape) As Integer
        Dim returnValue As Integer = EqualTo

        Select Case x.Location.Y
            Case Is < y.Location.Y
                returnValue = LessThan
            Case Is > y.Location.Y
                returnValue = GreaterThan
            Case Else
                Select Case x.Location.X
                    Case Is < y.Location.X
                        returnValue = LessThan
                    Case Is > y.Location.X
                        returnValue = GreaterThan
                End Select
        End Select

        Return returnValue
    End Function

    ''' <summary>
    ''' Orders by X+Y alone, so shapes at (10,0) and (0,10) compare as equal.
    ''' </summary>
    Public Shared Function CompareShapesOnLeftTop(x As Shape, y As Shape) As Integer
        Dim returnValue As Integer = EqualTo

        Select Case x.Location.Y + x.Location.X
            Case Is < y.Location.Y + y.Location.X
                returnValue = LessThan
            Case Is > y.Location.Y + y.Location.X
                returnValue = GreaterThan
        End Select

        Return returnValue
    End Function


    ''' <summary>
    ''' Ranges that only touch do not count: a value of 0..5 against a range of 5..10 gives 5 &gt;
    ''' 5, which is False. Equal minimums always count as intersecting, whatever the maximums are.
    ''' </summary>
    Public Shared Function AreRangesIntersected(valueMin As Integer,
                                                valueMax As Integer,
                                                rangeMin As Integer,
                                                rangeMax As Integer) As Boolean

        Select Case valueMin
            Case Is < rangeMin
                Return valueMax > rangeMin
            Case Is > rangeMin
                Return rangeMax > valueMin
            Case Else
                Return True
        End Select
    End Function
End Class
End Namespace
