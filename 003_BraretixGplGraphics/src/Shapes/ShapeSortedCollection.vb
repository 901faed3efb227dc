' Keeps shapes in the order given by Tool.CompareShapesOnLeftTop. When an element is inserted from
' outside, the Inserted handler removes it and inserts it again at its sorted position. m_Manual
' marks that repositioning so the handler ignores it. Lookup treats the sum of a shape's X and Y
' as the key and returns every shape with that sum.
Imports Braretix.[Shared].Collections
Imports System.Drawing
Imports NLog
Imports Braretix.Gpl.Graphics.Utils

Namespace Shapes
    Public Class ShapeSortedCollection
        Inherits PowerList(Of Shape)

        Protected Property Logger As Logger
        Private m_Manual As Boolean

        Public Sub New()
            Logger = LogManager.GetLogger(LoggerNameProvider.Shape)
            m_Manual = False
        End Sub

        'Find the right index by searching from endIndex
        Private Function InsertWithSearch(ByVal x As Shape, ByVal startIndex As Integer, ByVal endIndex As Integer) As Long
            ' Scans from the higher bound down and returns the slot after the first item not
            ' greater than x, so x is placed after items equal to it. If every item is greater, x
            ' goes at the lower bound. Example: ranks 1, 3 and 5 with x ranked 4 return 2.
            Dim max As Long = Math.Max(startIndex, endIndex)
            For i = max To Math.Min(startIndex, endIndex) Step -1
                Dim comparison As Integer = Tool.CompareShapesOnLeftTop(Item(i), x)
                If comparison <> Tool.GreaterThan Then
                    Return i + 1
                End If
            Next
            Return Math.Min(startIndex, endIndex)
        End Function

        ''' <summary>
        ''' Find the right index on which to insert the inserted item
        ''' </summary>
        ''' <param name="shape">Shape to insert</param>
        ''' <remarks></remarks>
        Private Sub InsertToRightPlace(ByVal shape As Shape)
            ' m_Manual stays True during the removal and the insertion, so if these calls raise
            ' Inserted the handler leaves them alone.
            m_Manual = True
            Dim cnt As Integer = 0
            Dim c As Integer = Count
            ' Count includes the new shape, so a single element needs no ordering.
            If c <= 1 Then
                m_Manual = False
                Return
            End If
            'the search of 'shape' index start from 0
            If c < 5 Then
                ' Lists of up to four elements are scanned linearly, using Count after the removal
                ' as the upper bound.
                Remove(shape)
                cnt = InsertWithSearch(shape, 0, Count - 1)
            Else
                Remove(shape)
                cnt = SearchLog(shape)
            End If
            Insert(cnt, shape)
            m_Manual = False
        End Sub

        ''' <summary>
        ''' search the right index by dichotomy search algorithm
        ''' </summary>
        ''' <param name="x">Shape be search in collection by index</param>
        ''' <returns>return the index of x by dichotomy search method</returns>
        ''' <remarks></remarks>
        Private Function SearchLog(ByVal x As Shape) As Long
            Dim min As Long = 0
            Dim max As Long = Count - 1
            Dim cnt As Long = Count \ 2
            While min - max >= 5
                Dim comparison As Integer = Tool.CompareShapesOnLeftTop(Item(cnt), x)
                If comparison = Tool.LessThan Then
                    max = cnt
                ElseIf comparison = Tool.GreaterThan Then
                    min = cnt
                Else
                    Return cnt
                End If
                cnt = max + (min - max) \ 2
            End While
            ' The final position comes from InsertWithSearch over the range between min and max.
            Return InsertWithSearch(x, max, min)
        End Function

        'By Dichotomy : find the key by min pos and max pos
        Private Function GetShapeIndex(ByVal key As Long) As Long
            Dim max As Long = Count - 1
            Dim min As Long = 0
            Dim avg As Long = Count \ 2
            ' Narrows by the X+Y key while more than three slots remain, which assumes the key
            ' ascends through the list. The remaining range is then scanned linearly.
            While max - min > 3
                Dim p As Point = Item(avg).Location
                Dim locationKey As Integer = p.X + p.Y
                If locationKey < CInt(key) Then
                    min = avg
                ElseIf locationKey > CInt(key) Then
                    max = avg
                Else
                    Return avg
                End If
                avg = min + (max - min) \ 2
            End While
            Return GetShapeIndex(key, min, max)
        End Function

        'looking for key on pos : min max
        Private Function GetShapeIndex(ByVal key As Long, ByVal minIndex As Long, ByVal maxIndex As Long) As Long
            ' Returns the first index in the range whose location sums to key, or -1 if none does.
            ' Example: a shape at (10, 20) matches key 30.
            For i As Integer = CInt(minIndex) To CInt(maxIndex)
                Dim p As Point = Item(i).Location
                If (p.X + p.Y) = key Then
                    Return i
                End If
            Next
            Return -1
        End Function

        Public Function GetShapeIndexCollection(ByVal key As Long) As List(Of Shape)
            Dim listShape As New List(Of Shape)
            ' Matching shapes are collected upward from the found index and then downward, so the
            ' result is not in collection order. An empty collection or a missing key returns an
            ' empty list.
            Dim cnt As Long = GetShapeIndex(key)
            If cnt = -1 Then Return listShape
            For i As Long = cnt To Count - 1
                Dim s As Shape = Item(CInt(i))
                If s.Location.X + s.Location.Y <> key Then
                    Exit For
                End If
                listShape.Add(s)
            Next
            For i As Long = cnt - 1 To 0 Step -1
                Dim s As Shape = Item(CInt(i))
                If s.Location.X + s.Location.Y <> key Then
                    Exit For
                End If
                listShape.Add(s)
            Next
            Return listShape
        End Function

        Private Sub ShapeCollection_Inserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of Shape)) Handles MyBase.Inserted
            ' Each insert not made by InsertToRightPlace is moved to its sorted place.
            If m_Manual = False Then
                InsertToRightPlace(e.Element)
            End If
        End Sub
    End Class
End Namespace
