' Finds the part of a series that falls inside a visible horizontal range and returns it as a new
' collection. The screen bounds are first mapped back to source X. A binary search that ends in a
' short linear scan then finds the nearest point index for each bound. Finally the interval is
' widened by one point on each side. Interval carries the resulting inclusive index pair. Log is a
' DataPointCollection whose caller picks the linking mode, and PropertyChangedArgs carries the
' details of a property change.
Imports System.Drawing
Namespace Graphics.TrendLog
Public Class Interval
    Public Property StartIndex As Integer
    Public Property EndIndex As Integer
    Public Property Invalid As Boolean

    ''' <summary>
    ''' Marked invalid when start is negative or end comes before start. For example, (3,2) is
    ''' invalid, while (0,0) is a valid single point.
    ''' </summary>
    Public Sub New(ByVal startIndex As Integer, ByVal endIndex As Integer)
        Me.StartIndex = startIndex
        Me.EndIndex = endIndex
        Me.Invalid = Not ((startIndex >= 0 And endIndex >= startIndex))
    End Sub
    ''' <summary>
    ''' Requires the series to be sorted by X. While the span exceeds 3 it halves the range, keeping
    ''' the split index, and returns at once on an exact match. It then lets LinearSearchIndex pick
    ''' the closest point.
    ''' </summary>
    Private Shared Function SearchNearrestIndex(ByVal minIndex As Integer, ByVal maxIndex As Integer, ByVal value As Single, ByVal series As Series) As Integer
        If (maxIndex - minIndex <= 3) Then
            Return LinearSearchIndex(minIndex, maxIndex, value, series)
        Else
            Dim splitIndex As Integer = minIndex + (maxIndex - minIndex) \ 2
            Dim splitValue As Single = series(splitIndex).X
            If splitValue = value Then
                Return splitIndex
            ElseIf splitValue < value Then
                Return SearchNearrestIndex(splitIndex, maxIndex, value, series)
            Else
                Return SearchNearrestIndex(minIndex, splitIndex, value, series)
            End If
        End If
    End Function

    ''' <summary>
    ''' The comparison is strict, so ties keep the lower index. For example, with X 10 and 20 and
    ''' value 15, it returns the index of 10.
    ''' </summary>
    Private Shared Function LinearSearchIndex(ByVal minIndex As Integer, ByVal maxIndex As Integer, ByVal value As Single, ByVal series As Series) As Integer
        Dim targetIndex As Integer = minIndex
        Dim nearrestDiff As Single = Math.Abs(series(targetIndex).X - value)
        Dim logPoint As LogPoint
        Dim diff As Single
        For i As Integer = minIndex + 1 To maxIndex
            logPoint = series(i)
            diff = Math.Abs(value - logPoint.X)
            If diff < nearrestDiff Then
                targetIndex = i
                nearrestDiff = diff
            End If
        Next
        Return targetIndex
    End Function

    ''' <summary>
    ''' The result is built with the public constructor, so it is unlinked and AddPoint only
    ''' appends. The series points' Previous/Next links therefore stay untouched. Points flagged
    ''' Invalid go to the result's InvalidItems instead.
    ''' </summary>
    Public Shared Function GetActivatingZoneList(ByVal series As Series, ByVal startValue As Single, ByVal endValue As Single, ByVal seriesStartIndex As Integer, ByVal seriesEndIndex As Integer) As DataPointCollection
        Dim activatingZoneList As New DataPointCollection
        If series.Count = 0 Then
            Return activatingZoneList
        End If
        Dim activatingZone As Interval = GetActivatingZone(series, startValue, endValue, seriesStartIndex, seriesEndIndex)
        If activatingZone.Invalid Then
            Return activatingZoneList
        End If
        For i As Integer = activatingZone.StartIndex To activatingZone.EndIndex
            activatingZoneList.AddPoint(series.Item(i))
        Next
        Return activatingZoneList
    End Function

    Public Shared Function GetActivatingZoneList(ByVal series As Series, ByVal startValue As Single, ByVal endValue As Single) As DataPointCollection
        'Only use this function when the result is obly needed for this time and in no other time 
        Return GetActivatingZoneList(series, startValue, endValue, 0, series.Count - 1)
    End Function

    ''' <summary>
    ''' Example with X 0,10,…,90: if the bounds map to 23 and 57, the nearest indices are 2 (X 20)
    ''' and 6 (X 60). Widening turns these into the interval 1..7.
    ''' </summary>
    Public Shared Function GetActivatingZone(ByVal series As Series, ByVal startValue As Single, ByVal endValue As Single, ByVal seriesStartIndex As Integer, ByVal seriesEndIndex As Integer) As Interval
        Dim minimumIndex As Integer = SearchNearrestIndex(seriesStartIndex, seriesEndIndex, series.MappingInfo.HorizontalTargetToSource(startValue), series)
        Dim maximumIndex As Integer = SearchNearrestIndex(seriesStartIndex, seriesEndIndex, series.MappingInfo.HorizontalTargetToSource(endValue), series)
        ' Takes one extra point beyond each edge where one exists, so the points just outside the
        ' visible range are included as well.
        If minimumIndex > 0 Then minimumIndex -= 1
        If maximumIndex < series.Count - 1 Then maximumIndex += 1
        Return New Interval(minimumIndex, maximumIndex)
    End Function

    ''' <summary>
    ''' Returns a pair rather than a location: X holds the mapped start and Y holds the mapped end.
    ''' </summary>
    Public Shared Function GetZone(ByVal map As LineMapInfo, ByVal startValue As Single, ByVal endValue As Single) As PointF
        Dim pt As New PointF(map.TargetToSource(startValue), map.TargetToSource(endValue))
        Return pt
    End Function

End Class

''' <summary>
''' Makes the protected constructor public so callers can create a linked log.
''' </summary>
Public Class Log
    Inherits DataPointCollection
    Public Sub New(ByVal noRelationship As Boolean)
        MyBase.New(noRelationship)
    End Sub
End Class
End Namespace

Namespace Graphics.TrendLog.Events
''' <summary>
''' Read-only after construction. Note that the constructor takes the new value before the old
''' value.
''' </summary>
Public Class PropertyChangedArgs : Inherits System.EventArgs
    Private m_NewPropertyValue As Object
    Private m_OldPropertyValue As Object
    Private m_Owner As Object
    Private m_PropertyName As String
    Private m_Group As Group

    Public ReadOnly Property Group As Group
        Get
            Return m_Group
        End Get
    End Property
    Public ReadOnly Property NewPropertyValue As Object
        Get
            Return m_NewPropertyValue
        End Get
    End Property
    Public ReadOnly Property OldPropertyValue As Object
        Get
            Return m_OldPropertyValue
        End Get
    End Property
    Public ReadOnly Property Owner As Object
        Get
            Return m_Owner
        End Get
    End Property
    Public ReadOnly Property PropertyName As String
        Get
            Return m_PropertyName
        End Get
    End Property
    Public Sub New(ByVal owner As Object, ByVal newItem As Object, ByVal oldItem As Object, ByVal propertyName As String, ByVal group As Group)
        m_NewPropertyValue = newItem
        m_OldPropertyValue = oldItem
        m_Owner = owner
        m_PropertyName = propertyName
        m_Group = group
    End Sub
End Class
End Namespace
