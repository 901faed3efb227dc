' Keeps a list of watch points, one for each Monitor block in a project whose watch variable name
' is not empty, and reports additions, removals and value changes as events. WatchList fills the
' list from the project when it is built. After that it follows the project's ShapeAdded and
' ShapeRemoved events, including monitors nested inside added or removed drawing documents. Each
' WatchPoint listens to its own Monitor, stores the last received value, and reports back through
' NotifyPointChanged. The PowerList Inserted and Removed events are what attach a point to its
' list and detach it again.
Imports Braretix.Shared.Collections
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks

#Region " WatchPoint "

''' <summary>
''' Represents a point that can be watched in the system.
''' </summary>
Public Class WatchPoint

    Private m_WatchList As WatchList

#Region " Public Properties "

    ''' <summary>
    ''' Gets the WatchList containing the WatchPoint instance.
    ''' </summary>
    Public ReadOnly Property WatchList() As WatchList
        Get
            Return m_WatchList
        End Get
    End Property
#End Region

#Region " Private Watached Monitor control code "

    ''' <summary>
    ''' WithEvents hooks the two handlers below to whatever monitor this field holds. Setting the
    ''' field to Nothing therefore also stops further monitor events reaching this point.
    ''' </summary>
    Private WithEvents m_Monitor As Monitor

    ''' <summary>
    ''' Gets the Monitor related to this particular WatchPoint.
    ''' </summary>
    Public ReadOnly Property Monitor() As Monitor
        Get
            Return m_Monitor
        End Get
    End Property

    ''' <summary>
    ''' Gets the WatchVariable of the attached Monitor.
    ''' </summary>
    Public ReadOnly Property VariableName() As String
        Get
            Return m_Monitor.WatchVariableName
        End Get
    End Property

    Private m_LastValueReceived As Single

    ''' <summary>
    ''' Gets the last value fo the Monitor.
    ''' </summary>
    Public ReadOnly Property LastValueReceived() As Single
        Get
            Return m_LastValueReceived
        End Get
    End Property

    Private m_LastFormattedValue As String

    ''' <summary>
    ''' Gets the last formated value of the Monitor.
    ''' </summary>
    Public ReadOnly Property LastFormattedValue() As String
        Get
            Return m_LastFormattedValue
        End Get
    End Property

#End Region

    Public Sub New(ByVal monitor As Monitor)
        m_Monitor = monitor
    End Sub

#Region " Private Monitor event handlers "

    'Monitor value received by the server.
    Private Sub OnMonitorMonitorValueReceived(sender As Object, e As MonitorValueReceivedEventArgs) Handles m_Monitor.MonitorValueReceived
        ' FormattedValue is used as the format string. For example, "{0:F2}" with a value of
        ' 3.14159 gives "3.14". Both fields are set before the list is notified, so PointChanged
        ' listeners read the new values.
        m_LastFormattedValue = String.Format(e.FormattedValue, e.Value)
        m_LastValueReceived = e.Value
        WatchList.NotifyPointChanged(Me)
    End Sub

    'We capture end user changes.
    Private Sub OnMonitorPropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles m_Monitor.PropertyChanged
        'If the user change the watchVariableName to empty - we remove the item from the list.
        If e.PropertyName = m_Monitor.WatchVariableNameProperty.Name Then
            ' An empty name means the monitor is no longer watched. Removing the point fires the
            ' list's Removed event, which raises PointRemoved and then detaches the point.
            If e.NewValue = String.Empty Then
                WatchList.Points.Remove(Me)
            Else
                WatchList.NotifyPointChanged(Me)
            End If
        End If


    End Sub

#End Region

    ''' <summary>
    ''' Called by the list when the point is inserted or removed. Passing Nothing also clears
    ''' m_Monitor, which unhooks the WithEvents handlers, so a detached point no longer reacts to
    ''' its monitor.
    ''' </summary>
    Friend Sub SetWatchList(ByVal watchList As WatchList)
        If watchList Is Nothing Then
            m_Monitor = Nothing
        End If
        m_WatchList = watchList
    End Sub

End Class

#End Region

#Region " WatchList "

''' <summary>
''' Event data for PointAdded, PointRemoved and PointChanged. It carries the WatchPoint concerned.
''' </summary>
Public Class WatchListPointEventArgs
    Inherits EventArgs

    Private m_Point As WatchPoint

    Public ReadOnly Property Point() As WatchPoint
        Get
            Return m_Point
        End Get
    End Property

    Public Sub New(ByVal point As WatchPoint)
        m_Point = point
    End Sub
End Class

Public Class WatchList

    ''' <summary>
    ''' WithEvents lets the handlers at the end of the class follow shapes being added to or removed
    ''' from the project.
    ''' </summary>
    Private WithEvents m_Project As Project

    Public ReadOnly Property Project() As Project
        Get
            Return m_Project
        End Get
    End Property

    ''' <summary>
    ''' The list's Inserted and Removed events, not the Add and Remove callers, are what attach and
    ''' detach points. So any code that changes Points directly gets the same bookkeeping and
    ''' events.
    ''' </summary>
    Private WithEvents m_Points As New PowerList(Of WatchPoint)
    Public ReadOnly Property Points() As PowerList(Of WatchPoint)
        Get
            Return m_Points
        End Get
    End Property

#Region " Public Events "

    Public Event PointAdded(ByVal sender As Object, ByVal e As WatchListPointEventArgs)
    Public Event PointRemoved(ByVal sender As Object, ByVal e As WatchListPointEventArgs)
    Public Event PointChanged(ByVal sender As Object, ByVal e As WatchListPointEventArgs)

#End Region

    ''' <summary>
    ''' The project is stored before the rebuild because RebuildWatchList reads m_Project.
    ''' PointAdded events raised during the rebuild come before any handler outside the object can
    ''' be attached.
    ''' </summary>
    Public Sub New(ByVal prj As Project)
        m_Project = prj
        RebuildWatchList()
    End Sub

#Region " WatchList building "

    Private Sub RebuildWatchList()
        Dim monitors As List(Of Shape) = m_Project.GetShapesOfType(GetType(Monitor), True, False)
        For Each monitorBlock As Monitor In monitors
            ' Monitors with a null or empty name are skipped, so the list starts with watchable
            ' monitors only.
            If Not String.IsNullOrEmpty(monitorBlock.WatchVariableName) Then
                Me.Points.Add(New WatchPoint(monitorBlock))
            End If
        Next
    End Sub

#End Region

#Region " WatchList Event handling "

    Protected Overridable Sub OnPointAdded(ByVal e As WatchListPointEventArgs)
        RaiseEvent PointAdded(Me, e)
    End Sub

    Protected Overridable Sub OnPointRemoved(ByVal e As WatchListPointEventArgs)
        RaiseEvent PointRemoved(Me, e)
    End Sub

    Protected Overridable Sub OnPointChanged(ByVal e As WatchListPointEventArgs)
        RaiseEvent PointChanged(Me, e)
    End Sub

    Private Sub OnPointsInserted(sender As Object, e As PowerListEventArgs(Of WatchPoint)) Handles m_Points.Inserted
        ' The point is attached before PointAdded is raised, so handlers already see its
        ' WatchList.
        e.Element.SetWatchList(Me)
        OnPointAdded(New WatchListPointEventArgs(e.Element))
    End Sub

    Private Sub OnPointsRemoved(sender As Object, e As PowerListEventArgs(Of WatchPoint)) Handles m_Points.Removed
        ' The event is raised before the point is detached, so handlers can still read its Monitor
        ' and WatchList.
        OnPointRemoved(New WatchListPointEventArgs(e.Element))
        e.Element.SetWatchList(Nothing)
    End Sub

#End Region

#Region " WatchList Interface "

    Friend Sub NotifyPointChanged(ByVal point As WatchPoint)
        OnPointChanged(New WatchListPointEventArgs(point))
    End Sub

    ''' <summary>
    ''' Adds a point only if none already wraps this exact Monitor instance. Reporting the same
    ''' block twice therefore leaves a single point.
    ''' </summary>
    Friend Sub AddMonitorBlock(ByVal block As Monitor)
        Dim point As WatchPoint = GetPointFromMonitorBlock(block)
        If point Is Nothing Then
            point = New WatchPoint(block)
            Me.Points.Add(point)
        End If
    End Sub

    ''' <summary>
    ''' Compares by reference with Is, not by variable name. It returns the first match, or Nothing
    ''' if the block is not watched.
    ''' </summary>
    Public Function GetPointFromMonitorBlock(ByVal block As Monitor) As WatchPoint
        For Each point As WatchPoint In Me.Points
            If point.Monitor Is block Then
                Return point
            End If
        Next
        Return Nothing
    End Function

    Public Function GetPointFromVariableName(ByVal variableName As String) As WatchPoint
        For Each point As WatchPoint In Me.Points
            ' The comparison is case-insensitive using the invariant culture, so "speed" matches
            ' "SPEED". If several monitors share a name, the earliest point in the list is
            ' returned.
            If String.Equals(point.VariableName, variableName, StringComparison.InvariantCultureIgnoreCase) Then
                Return point
            End If
        Next
        Return Nothing
    End Function

#End Region

#Region " Project monitoring "

    Private Sub OnProjectShapeAdded(ByVal sender As Object, ByVal e As ShapeEventArgs) Handles m_Project.ShapeAdded
        'A Monitor is directly added - if it can be watched we add it
        If TypeOf e.Shape Is Monitor Then
            Dim monitorBlock As Monitor = e.Shape
            If Not String.IsNullOrEmpty(monitorBlock.WatchVariableName) Then
                AddMonitorBlock(monitorBlock)
            End If
        End If

        'A CompositeContainer is added - if we find watchable monitors we add them
        If TypeOf e.Shape Is IDrawingDocument Then
            ' An added document may hold several monitors. Each one with a non-empty name goes
            ' through AddMonitorBlock, which skips blocks that are already watched.
            Dim monitors As List(Of Shape) = CType(e.Shape, IDrawingDocument).GetShapesOfType(GetType(Monitor), True, False)
            For Each monitorBlock As Monitor In monitors
                Dim point As WatchPoint = GetPointFromMonitorBlock(monitorBlock)
                If Not String.IsNullOrEmpty(monitorBlock.WatchVariableName) Then
                    AddMonitorBlock(monitorBlock)
                End If
            Next
        End If
    End Sub

    Private Sub OnProjectShapeRemoved(ByVal sender As Object, ByVal e As ShapeEventArgs) Handles m_Project.ShapeRemoved
        'A Monitor is directly removed - if it is watched we remove it
        If TypeOf e.Shape Is Monitor Then
            Dim point As WatchPoint = GetPointFromMonitorBlock(e.Shape)
            ' The Contains check means only a point actually in the list is removed. A monitor
            ' that was never watched is passed over.
            If Me.Points.Contains(point) Then
                Me.Points.Remove(point)
            End If
        End If

        'A CompositeContainer is removed - if we find watched monitors we remove them
        If TypeOf e.Shape Is IDrawingDocument Then
            ' When a document is removed, every monitor inside it is looked up, and any point
            ' still in the list is removed. Each removal fires PointRemoved.
            Dim monitors As List(Of Shape) = CType(e.Shape, IDrawingDocument).GetShapesOfType(GetType(Monitor), True, False)
            For Each monitorBlock As Monitor In monitors
                Dim point As WatchPoint = GetPointFromMonitorBlock(monitorBlock)
                If Me.Points.Contains(point) Then
                    Me.Points.Remove(point)
                End If
            Next
        End If
    End Sub

#End Region

End Class

#End Region
