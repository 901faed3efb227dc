' A named list of series belonging to one TrendLogManager; the constructor forbids duplicates and
' null entries. Lookups scan in list order. BringToFront and SendToBack move a series to the last
' or the first index. Hit testing checks legends across all series before checking the series
' themselves.
Imports Braretix.Win.Graphics.TrendLog.Events

Namespace Graphics.TrendLog
  Public Class SeriesCollection
    Inherits Braretix.Shared.Collections.PowerList(Of Series)

#Region " Propriétés "
    Protected Property Manual As Boolean
    Public Property Name As String
    Public Property Manager As TrendLogManager
#End Region

#Region " Constructeur "
    Public Sub New(manager As TrendLogManager, name As String)
      Me.Manager = manager
      Me.Name = name
      Me.AllowMultipleInstances = False
      Me.AllowNullValues = False
    End Sub
#End Region

#Region " Public functions "
    ''' <summary>
    ''' A match on Name anywhere in the list beats a DisplayName match, because the second loop only
    ''' runs when the first finds nothing. Both comparisons are case-sensitive.
    ''' </summary>
    Public Function ItemByName(name As String) As Series
      For Each value As Series In Me
        If value.Name.Equals(name) Then Return value
      Next

      For Each value As Series In Me
        If value.DisplayName.Equals(name) Then Return value
      Next

      Return Nothing
    End Function

    Public Function ItemByIndex(ByVal index As Integer) As Series
      For Each value As Series In Me
        If value.Index.Equals(index) Then Return value
      Next
      Return Nothing
    End Function

    Public Sub BringToFront(ByVal value As Series)
      If value Is Nothing OrElse Not Me.Contains(value) Then Exit Sub

      ' Manual is true only while MoveItemToIndex runs, and it is reset right after.
      Me.Manual = True

      'on positionne en dernier
      MyBase.MoveItemToIndex(value, Me.Count - 1)

      If Tools.Manager.Logger.IsTraceEnabled Then Tools.Manager.Logger.Trace("curve {0} is bringed to front.", value.DisplayName)

      Me.Manual = False
    End Sub

    Public Sub SendToBack(ByVal value As Series)
      If value Is Nothing OrElse Not Me.Contains(value) Then Exit Sub

      Me.Manual = True

      'on positionne en premier
      MyBase.MoveItemToIndex(value, 0)

      If Tools.Manager.Logger.IsTraceEnabled Then Tools.Manager.Logger.Trace("curve {0} is sent to back.", value.Name)

      Me.Manual = False
    End Sub


    Public Function GetVisibleItem(ByVal e As PointF) As Series
      ' A legend hit on any series wins over a plot hit on an earlier one; within each pass, the
      ' lowest index wins.
      For Each series As Series In Me
        If series.IsLegendVisible(e) Then Return series
      Next
      For Each series As Series In Me
        If series.IsVisible(e) Then Return series
      Next

      Return Nothing
    End Function

    Public Function IsValidZoomRegion(rect As RectangleF) As Boolean
      ' True as soon as one series accepts the rectangle; an empty collection gives False.
      For Each item As Series In Me
        If item.IsValidZoomRegion(rect) Then Return True
      Next
      Return False
    End Function
#End Region

#Region "Events"
    ''' <summary>
    ''' Shadows hides any PropertyChanged declared by the base list, so handlers attached through a
    ''' base-typed reference do not see this event.
    ''' </summary>
    Public Shadows Event PropertyChanged(ByVal sender As Object, e As PropertyChangedArgs)
#End Region
  End Class
End Namespace
