' Shows the history of one BACnet/IP trend log as a single time series. The caller must set
' TrendLogResource before initialization. PreInitialization uses it for the title, configures the
' trend manager and subscribes to reload requests. CreateSeries fills the cached point list when
' it is empty, then builds a value axis, a time axis spanning the oldest to the newest point, and
' one series named after the logged property. LoadSeriesPoints replaces the series contents with
' the cached list; PostInitialization calls it directly, and a reload request refreshes the cache
' first. Binary and multistate objects are drawn as plain lines, and all other objects as lines
' with points.
Imports Braretix.Gpl.UI.Forms

Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Types
Imports Braretix.Win.Graphics.TrendLog
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms.IP

Public Class BacnetIPSingleTrendLogHistoryView
    Inherits TrendLogBaseForm


    Dim m_TrendLogResource As BacnetIPObjectResource
    ''' <summary>
    ''' Cached records shared by CreateSeries, LoadSeriesPoints and the reload handler; it is
    ''' Nothing until the first fetch.
    ''' </summary>
    Dim m_PointList As List(Of DateTimeLogPoint)

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Must be assigned before the form initializes, because PreInitialization and CreateSeries
    ''' dereference it without a null check.
    ''' </summary>
    Public Property TrendLogResource As BacnetIPObjectResource
        Get
            Return Me.m_TrendLogResource
        End Get
        Set(ByVal value As BacnetIPObjectResource)
            Me.m_TrendLogResource = value
        End Set
    End Property

    Protected Overrides Sub PreInitialization()
        Me.Text = "Trend Log  [" + Me.m_TrendLogResource.ObjectName.Value + "]"
        Me.Icon = TrendLogManager.GetIcon(ActionIcon.TrenLogLogo)
        Me.UltraStatusBar1.Panels("Message").Text = ""
        Me.TrendLogManager.ViewMode = TrendLogViewMode.PointsHistory
        Me.TrendLogManager.GroupName = "TrendLog"
        Me.TrendLogManager.SeriesAxisColorSynchronized = True
        Me.TrendLogManager.DrawSeriesPoint = False
        ' The handler below acts only on ReloadData requests and ignores every other action.
        AddHandler Me.TrendLogManager.ActionRequest, AddressOf OnActionRequest

    End Sub

    Private Sub OnActionRequest(ByVal sender As Object, ByVal e As Events.ActionResquestArgs)
        If (e.ActionResquest = BackgroundOperation.ReloadData) Then
            Cursor.Current = Cursors.WaitCursor
            Try
                ' A reload always fetches fresh records before repainting. LoadSeriesPoints
                ' creates the series itself if none exists yet, for example when the log was empty
                ' at start-up.
                Me.m_PointList = Me.GetPointHistory()
                Me.LoadSeriesPoints()
            Finally
                ' The cursor is restored in Finally, so a failed fetch does not leave the wait
                ' cursor showing.
                Cursor.Current = Cursors.Default
            End Try


        End If

    End Sub

    Protected Overrides Sub PostInitialization()
        ' When the log had no records, CreateSeries added no series, so nothing is loaded or
        ' styled here.
        If (Me.TrendLogManager.Series.Count > 0) Then
            Me.LoadSeriesPoints()

            ' The object type of the resource selects the style: discrete types (binary and
            ' multistate) get a plain line, and everything else keeps LineAndPoint, which is also
            ' the series default.
            Select Case TrendLogResource.ObjectType
                Case ObjectType.BinaryInput, ObjectType.BinaryOutput, ObjectType.BinaryValue, ObjectType.MultiStateInput, ObjectType.MultiStateOutput, ObjectType.MultiStateValue
                    Me.TrendLogManager.Series(0).LineStyle = SeriesLineStyle.Line
                Case Else
                    Me.TrendLogManager.Series(0).LineStyle = SeriesLineStyle.LineAndPoint

            End Select

        End If
    End Sub


    Protected Overrides Sub CreateSeries()
        Manual = True
        ' Records are fetched only when nothing is cached, so a list already loaded by a reload is
        ' reused instead of being read again.
        If Me.m_PointList Is Nothing OrElse Me.m_PointList.Count = 0 Then
            Me.m_PointList = Me.GetPointHistory()

        End If

        ' For an empty log no axes or series are created, yet Loaded is still set to True below.
        If (Me.m_PointList.Count > 0) Then

            ' add vertical axis
            Dim groupName As String = "Value"
            Dim verticalAxisBack As New NumericVerticalAxisInfo(Me.TrendLogManager, groupName, System.Drawing.Color.Green, MyBase.Font, 0, 1)
            verticalAxisBack.GroupName = groupName
            Me.TrendLogManager.VerticalAxis.Add(verticalAxisBack)
            ' horizotal axis
            Dim groupName2 As String = "Time"
            ' The oldest and newest points are found by scanning the whole list, so the records
            ' need not be in time order. For example, points at 10:05, 10:00 and 10:10 give an
            ' axis from 10:00 to 10:10.
            Dim horizontalAxis As New DateTimeHorizontalAxisInfo(Me.TrendLogManager, groupName2, System.Drawing.Color.Green, MyBase.Font, Me.GetOldestPoint(m_PointList).DateTime(), Me.GetNewestPoint(m_PointList).DateTime())
            horizontalAxis.GroupName = groupName2
            horizontalAxis.BaseDisplayName = groupName2
            Me.TrendLogManager.HorizontalAxis.Add(horizontalAxis)
            ' add series in manager
            Dim propertyName As String
            ' A trend log resource names the property from its own Source; any other object
            ' resource uses the Source of its associated trend log.
            If TypeOf Me.m_TrendLogResource Is BacnetIPTrendLogResource Then
                propertyName = DirectCast(Me.m_TrendLogResource, BacnetIPTrendLogResource).Source.Value.PropertyIdentifier.Value.ToString
            ElseIf TypeOf Me.m_TrendLogResource Is BacnetIPObjectResource Then
                propertyName = Me.m_TrendLogResource.GetTrendLogResource.Source.Value.PropertyIdentifier.Value.ToString
            Else
                propertyName = "PresentValue"
            End If
            ' The constructor's Point style is replaced by LineAndPoint in the initializer. Index
            ' 0 matches the Series(0) lookups used elsewhere.
            Dim datetimeSeries As DateTimeSeries = New DateTimeSeries(Me.TrendLogManager, verticalAxisBack, horizontalAxis, SeriesLineStyle.Point, propertyName, System.Drawing.Color.Green) With {
                .Thickness = 2,
                .LineStyle = SeriesLineStyle.LineAndPoint,
                .Index = 0
            }
            Me.TrendLogManager.Series.Add(datetimeSeries)
        End If
        Loaded = True
        Manual = False
    End Sub

    Private Sub LoadSeriesPoints()
        ' An empty list leaves any existing series untouched rather than clearing it.
        If (Me.m_PointList.Count > 0) Then
            If Me.TrendLogManager.Series.Count = 0 Then
                Me.CreateSeries()
            End If
            ' The point limit is at least 10000 and is raised to the list size when needed. For
            ' example, 300 points keep 10000, while 25000 points set it to 25000.
            Me.TrendLogManager.MaximumCount = Math.Max(10000, Me.m_PointList.Count)
            Dim series As DateTimeSeries = CType(Me.TrendLogManager.Series(0), DateTimeSeries)
            ' Clearing first makes a reload replace the plotted points instead of appending
            ' duplicates.
            series.Clear()
            For Each cursorAtomicValue As DateTimeLogPoint In Me.m_PointList
                series.Add(cursorAtomicValue)
            Next
        End If
    End Sub

    Private Function GetPointHistory() As List(Of DateTimeLogPoint)
        Dim points As List(Of DateTimeLogPoint) = New List(Of DateTimeLogPoint)
        ' Each record becomes one point holding its timestamp and value, kept in the order the
        ' resource returns them.
        For Each record As ITrendLogRecord In Me.m_TrendLogResource.GetTrendLogRecords
            points.Add(New DateTimeLogPoint(record.TimeStamp, record.Value))

        Next

        Return points
    End Function

    ''' <summary>
    ''' Returns Nothing for an empty list, and when timestamps tie the earliest entry in the list is
    ''' kept. The only caller here runs it after checking that the list is non-empty.
    ''' </summary>
    Private Shared Function GetOldestPoint(points As List(Of DateTimeLogPoint)) As DateTimeLogPoint
        Dim oldestPoint As DateTimeLogPoint = Nothing
        For Each p As DateTimeLogPoint In points
            If (oldestPoint Is Nothing) Then
                oldestPoint = p
            ElseIf oldestPoint.DateTime().CompareTo(p.DateTime()) > 0 Then
                oldestPoint = p
            End If
        Next
        Return oldestPoint
    End Function

    ''' <summary>
    ''' Mirrors GetOldestPoint with the comparison reversed. It returns Nothing for an empty list,
    ''' and the first of several equal timestamps wins.
    ''' </summary>
    Private Shared Function GetNewestPoint(points As List(Of DateTimeLogPoint)) As DateTimeLogPoint
        Dim newestPoint As DateTimeLogPoint = Nothing
        For Each p As DateTimeLogPoint In points
            If newestPoint Is Nothing Then
                newestPoint = p
            ElseIf newestPoint.DateTime().CompareTo(p.DateTime()) < 0 Then
                newestPoint = p
            End If
        Next
        Return newestPoint
    End Function

    ''' <summary>
    ''' Intentionally empty: this view holds nothing extra to release beyond the base form.
    ''' </summary>
    Protected Overrides Sub DisposeObjects()
    End Sub

    Private Sub BacnetIPSingleTrendLogHistoryView_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Puts the point limit back to the 10000 floor, which LoadSeriesPoints may have raised for
        ' a large log.
        Me.TrendLogManager.MaximumCount = 10000
    End Sub
End Class
