' Plots live values from a LiveTrendLog block as chart series, either against wall-clock time or
' against a numeric X value, depending on the block's TimeBaseLog flag. LiveTrendLogBlock must be
' set before PreInitialization runs, because it reads the block's NamePath and fills the four-slot
' color table. CreateSeries builds the axes and series for each input port whose name starts with
' "y", then subscribes exactly one value-received handler. The handlers and DisposeObjects share
' one lock, so a value cannot be added while the block is being detached. Changes to
' NumberOfInputs or TimeBaseLog on the block rebuild the chart.
Option Explicit On
Option Strict On

Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Win.Graphics
Imports Braretix.Win.Graphics.TrendLog

Namespace Forms
Public Class TrendLogView
  Inherits TrendLogBaseForm

#Region "Attributes"

  ''' <summary>
  ''' Declared WithEvents so that PropertyChanged is handled automatically; assigning Nothing in
  ''' DisposeObjects also detaches that handler.
  ''' </summary>
  Private WithEvents m_LiveTrendLogBlock As LiveTrendLog
  ''' <summary>
  ''' Holds one color per value slot, indexes 0 to 3, filled by InitializeColors; a TypeIndex
  ''' outside that range has no color.
  ''' </summary>
  Private m_Colors() As Color
  ''' <summary>
  ''' Serializes the live-value handlers against DisposeObjects.
  ''' </summary>
  Private m_CloseRequestLockObject As New System.Object()

#End Region

#Region "Public Properties"

  Public Property LiveTrendLogBlock As LiveTrendLog
    Get
      Return m_LiveTrendLogBlock
    End Get
    Set(value As LiveTrendLog)
      m_LiveTrendLogBlock = value
    End Set
  End Property

#End Region

#Region "Protected Methods"

  Protected Overrides Sub PreInitialization()
    ' Needs m_LiveTrendLogBlock to be set already, since NamePath is read here.
    Text = "Live Trend Log  [" & m_LiveTrendLogBlock.NamePath & "]"
    Icon = CType(TrendLogManager.GetIcon(ActionIcon.LiveTrendLog), Icon)
    TrendLogManager.GroupName = "LiveTrendLog"
    TrendLogManager.SeriesAxisColorSynchronized = True
    UltraStatusBar1.Panels("Message").Text = ""
    InitializeColors()
  End Sub

  Protected Overrides Sub PostInitialization()
  End Sub

  Private Sub BuildDateTimeChart()

    ' Fixes the start of the two-minute time window that CreateDateTimeHorizontalAxis uses, so the
    ' axes must be created after this assignment.
    DateTime = Date.Now
    TrendLogManager.DrawSeriesPoint = False
    CreateVerticalAxis("Value")
    CreateDateTimeHorizontalAxis("Time")

    ' Each slot reuses its series by TypeIndex, so a NumberOfInputs change only renames existing
    ' series and adds missing ones instead of recreating everything.
    For index = 0 To m_LiveTrendLogBlock.NumberOfInputs - 1
      Dim inputPort As Port = CType(m_LiveTrendLogBlock.InputPorts(index), Port)
      Dim TypeIndex As Integer = GetValueType(inputPort.Name)

      If TypeIndex <> -1 Then

        Dim existingSeries As Series = TrendLogManager.Series.ItemByIndex(TypeIndex)
        If existingSeries Is Nothing Then

          ' Axis names follow the "Value n"/"Time n" pattern from CreateVerticalAxis and
          ' CreateDateTimeHorizontalAxis, with n = TypeIndex + 1; Solid is passed to the
          ' constructor but is overridden by Marks.
          TrendLogManager.Series.Add(New DateTimeSeries(TrendLogManager, TrendLogManager.VerticalAxis.ItemByName(String.Format("Value {0}", TypeIndex + 1)), TrendLogManager.HorizontalAxis.ItemByName(String.Format("Time {0}", TypeIndex + 1)), SeriesLineStyle.Solid, inputPort.DisplayName, m_Colors(TypeIndex)) With {.Thickness = 2, .LineStyle = SeriesLineStyle.Marks, .Index = TypeIndex})

        Else

          existingSeries.DisplayName = inputPort.DisplayName

        End If

      End If

    Next index

    'determine which series were created and remove unused
    Dim UnusedSeries As New List(Of Series)
    ' Series at positions NumberOfInputs and above are dropped; for example, with 2 inputs and 4
    ' series, the items at indexes 2 and 3 are removed.
    Dim LoopTo As Integer = m_LiveTrendLogBlock.NumberOfInputs

    For index = LoopTo To TrendLogManager.Series.Count - 1
      UnusedSeries.Add(TrendLogManager.Series.ItemByIndex(index))
    Next index

    ' Removal is deferred to a second loop so the collection is not changed while it is being
    ' indexed.
    For Each unused In UnusedSeries
      TrendLogManager.Series.Remove(unused)
      unused.Dispose()
    Next unused

    ' Only after this do the live handlers accept values.
    Loaded = True

  End Sub

  Private Sub BuildNumericChart()

    DateTime = Date.Now
    TrendLogManager.DrawSeriesPoint = False
    CreateNumericHorizontalAxis("X")
    CreateVerticalAxis("Y")

    For index = 0 To m_LiveTrendLogBlock.InputPorts.Count - 1
      Dim inputPort As Port = CType(m_LiveTrendLogBlock.InputPorts(index), Port)
      Dim TypeIndex As Integer = GetValueType(inputPort.Name)

      If TypeIndex <> -1 Then

        Dim existingSeries As Series = TrendLogManager.Series.ItemByIndex(TypeIndex)
        If existingSeries Is Nothing Then

          ' Same as the date-time build, but it uses the "Y n"/"X n" axis pair and NumericSeries.
          TrendLogManager.Series.Add(New NumericSeries(TrendLogManager, TrendLogManager.VerticalAxis.ItemByName(String.Format("Y {0}", TypeIndex + 1)), TrendLogManager.HorizontalAxis.ItemByName(String.Format("X {0}", TypeIndex + 1)), SeriesLineStyle.Solid, inputPort.DisplayName, m_Colors(TypeIndex)) With {.Thickness = 2, .LineStyle = SeriesLineStyle.Marks, .Index = TypeIndex})

        Else

          existingSeries.DisplayName = inputPort.DisplayName

        End If

      End If

    Next index

    'determine which series were created and remove unused
    Dim UnusedSeries As New List(Of Series)
    Dim LoopTo As Integer = m_LiveTrendLogBlock.NumberOfInputs

    For index = LoopTo To TrendLogManager.Series.Count - 1
      UnusedSeries.Add(TrendLogManager.Series.ItemByIndex(index))
    Next index

    For Each unused In UnusedSeries
      ' Unlike the date-time build, the numeric build also drops the series' vertical axis.
      TrendLogManager.VerticalAxis.Remove(unused.VerticalAxis)
      TrendLogManager.Series.Remove(unused)
      unused.Dispose()
    Next unused

    Loaded = True

  End Sub

  Private Sub CreateVerticalAxis(ByVal baseName As String)

    For index = 0 To m_LiveTrendLogBlock.InputPorts.Count - 1
      Dim inputPort As Port = CType(m_LiveTrendLogBlock.InputPorts(index), Port)
      Dim TypeIndex As Integer = GetValueType(inputPort.Name)

      If TypeIndex <> -1 Then

        ' For example, port "Y2" gives TypeIndex 1 and axis name "Value 2" or "Y 2".
        Dim axisName As String = String.Format("{0} {1}", baseName, TypeIndex + 1)
        If TrendLogManager.VerticalAxis.ItemByName(axisName) Is Nothing Then

          ' Vertical axes are only added when missing, so repeated rebuilds keep the existing
          ' ones; the fixed range is -100 to 200.
          TrendLogManager.VerticalAxis.Add(New NumericVerticalAxisInfo(TrendLogManager, axisName, m_Colors(TypeIndex), Font, -100.0F, 200.0F) With {.GroupName = baseName})

        End If

      End If

    Next index

  End Sub

  Private Sub CreateNumericHorizontalAxis(ByVal baseName As String)

    For index = 0 To m_LiveTrendLogBlock.InputPorts.Count - 1
      Dim inputPort As Port = CType(m_LiveTrendLogBlock.InputPorts(index), Port)
      Dim TypeIndex As Integer = GetValueType(inputPort.Name)

      If TypeIndex <> -1 Then

        Dim axisName As String = String.Format("{0} {1}", baseName, TypeIndex + 1)
        If TrendLogManager.HorizontalAxis.ItemByName(String.Format("{0} {1}", baseName, TypeIndex + 1)) Is Nothing Then

          ' Numeric X axes span -100 to 100.
          TrendLogManager.HorizontalAxis.Add(New NumericHorizontalAxisInfo(TrendLogManager, axisName, m_Colors(TypeIndex), Font, -100.0F, 100.0F) With {.GroupName = baseName})

        End If

      End If

    Next index

  End Sub

  Private Sub CreateDateTimeHorizontalAxis(ByVal baseName As String)

    For index = 0 To m_LiveTrendLogBlock.InputPorts.Count - 1
      Dim inputPort As Port = CType(m_LiveTrendLogBlock.InputPorts(index), Port)
      Dim TypeIndex As Integer = GetValueType(inputPort.Name)

      If TypeIndex <> -1 Then

        Dim axisName As String = String.Format("{0} {1}", baseName, TypeIndex + 1)
        If TrendLogManager.HorizontalAxis.ItemByName(axisName) Is Nothing Then

          ' Spans two minutes starting at the DateTime value captured in BuildDateTimeChart.
          TrendLogManager.HorizontalAxis.Add(New DateTimeHorizontalAxisInfo(TrendLogManager, axisName, m_Colors(TypeIndex), Font, DateTime, DateTime.AddMinutes(2)) With {.GroupName = baseName, .BaseDisplayName = baseName})

        End If

      End If

    Next index

  End Sub

  Protected Overrides Sub CreateSeries()

    ' While Manual is True, the value handlers exit early, so no point is added during the
    ' rebuild.
    Manual = True

    ' Both handlers are removed first (removing one that is not attached does nothing), so that
    ' after a mode switch exactly one handler remains subscribed.
    RemoveHandler m_LiveTrendLogBlock.LiveTrendLogValueReceived, AddressOf DateTimeLogPoint_LiveValueChanged
    RemoveHandler m_LiveTrendLogBlock.LiveTrendLogValueReceived, AddressOf NumericLogPoint_LiveValueChanged

    If LiveTrendLogBlock.TimeBaseLog Then
      BuildDateTimeChart()
      AddHandler m_LiveTrendLogBlock.LiveTrendLogValueReceived, AddressOf DateTimeLogPoint_LiveValueChanged
    Else
      BuildNumericChart()
      AddHandler m_LiveTrendLogBlock.LiveTrendLogValueReceived, AddressOf NumericLogPoint_LiveValueChanged
    End If

    Manual = False

  End Sub

  Private Sub InitializeColors()

    Dim colors() As Color = {Color.SeaGreen, Color.Orange, Color.DeepSkyBlue, Color.White}
    Dim _colors(3) As Color

    'build default color
    For index = 0 To 3
      ' Each slot gets its color from TrendLogConfig, with the matching built-in color passed in.
      _colors(index) = TrendLogConfig.GetDefaultSeriesColor(index, True, colors(index))
    Next index

    m_Colors = _colors

  End Sub

  Private Sub DateTimeLogPoint_LiveValueChanged(ByVal sender As Object, ByVal e As LiveTrendLogValueReceivedEventArgs)

    SyncLock m_CloseRequestLockObject

      ' Values are ignored until the chart is built, during a rebuild, and after DisposeObjects
      ' has cleared the block.
      If Not Loaded OrElse m_LiveTrendLogBlock Is Nothing OrElse Manual Then
        Exit Sub
      End If

      For index = 0 To m_LiveTrendLogBlock.NumberOfInputs - 1
        Dim inputPort As Port = CType(m_LiveTrendLogBlock.InputPorts(index), Port)
        Dim TypeIndex As Integer = GetValueType(inputPort.Name)

        If TypeIndex <> -1 Then
          Dim targetSeries As DateTimeSeries = DirectCast(TrendLogManager.Series.ItemByIndex(TypeIndex), DateTimeSeries)
          ' The X coordinate is the local receive time, not a timestamp from the event; Y is taken
          ' from the event by slot.
          Dim logPoint As New DateTimeLogPoint(Date.Now, CSng(e.YValues(TypeIndex)))

          targetSeries.Add(logPoint)
        End If
      Next index

    End SyncLock

  End Sub

  Private Sub NumericLogPoint_LiveValueChanged(ByVal sender As Object, ByVal e As LiveTrendLogValueReceivedEventArgs)

    SyncLock m_CloseRequestLockObject

      If Not Loaded OrElse m_LiveTrendLogBlock Is Nothing OrElse Manual Then
        Exit Sub
      End If

      For index = 0 To m_LiveTrendLogBlock.InputPorts.Count - 1
        Dim inputPort As Port = CType(m_LiveTrendLogBlock.InputPorts(index), Port)
        Dim TypeIndex As Integer = GetValueType(inputPort.Name)

        If TypeIndex <> -1 Then
          Dim targetSeries As NumericSeries = DirectCast(TrendLogManager.Series.ItemByIndex(TypeIndex), NumericSeries)
          ' Here the X coordinate comes from the event's XValue instead of the clock.
          Dim logPoint As New NumericLogPoint(CSng(e.XValue), CSng(e.YValues(TypeIndex)))

          targetSeries.Add(logPoint)
        End If

      Next index

    End SyncLock

  End Sub

  ''' <summary>
  ''' Maps a port name to a zero-based value slot: "Y3" or "y3" gives 2, "Y" alone gives 0, and any
  ''' name not starting with "y" gives -1, which callers skip.
  ''' </summary>
  Private Function GetValueType(ByVal value As String) As Integer

    If value.ToLower.StartsWith("y") Then

      ' Like "*#" matches only when the last character is a digit; the whole text after the first
      ' character is then converted.
      If value Like "*#" Then
        Return CInt(value.Substring(1)) - 1
      End If

      Return 0

    End If

    Return -1

  End Function

  Private Sub m_LiveTrendLogBlock_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Handles m_LiveTrendLogBlock.PropertyChanged

    Select Case e.PropertyName

      Case "NumberOfInputs"
        CreateSeries()

      Case "TimeBaseLog"
        ' The time-based and numeric modes use different axis and series types, so everything is
        ' cleared before rebuilding; a NumberOfInputs change keeps the existing objects and reuses
        ' them.
        TrendLogManager.HorizontalAxis.Clear()
        TrendLogManager.VerticalAxis.Clear()
        TrendLogManager.Series.Clear()
        CreateSeries()

    End Select

  End Sub

  Protected Overrides Sub DisposeObjects()

    SyncLock m_CloseRequestLockObject

      If m_LiveTrendLogBlock IsNot Nothing Then

        ' Only the handler matching the current mode is attached, because CreateSeries subscribes
        ' just one of the two.
        If m_LiveTrendLogBlock.TimeBaseLog Then
          RemoveHandler m_LiveTrendLogBlock.LiveTrendLogValueReceived, AddressOf DateTimeLogPoint_LiveValueChanged
        Else
          RemoveHandler m_LiveTrendLogBlock.LiveTrendLogValueReceived, AddressOf NumericLogPoint_LiveValueChanged
        End If

        ' Clearing the field inside the lock makes any handler call that is waiting on the lock
        ' exit at its Nothing check.
        m_LiveTrendLogBlock = Nothing

      End If

    End SyncLock

  End Sub

#End Region

End Class
End Namespace
