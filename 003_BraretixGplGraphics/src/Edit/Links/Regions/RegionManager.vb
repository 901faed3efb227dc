' Holds the selection helpers and region bookkeeping of the region manager, which works against
' the GlobalManager passed at construction. The selection methods apply replace, union, toggle and
' add rules to shape and link collections, and the link union also brings newly added links to the
' front. The region helpers dispose discarded regions, walk neighbour links up or down from a
' shape's input or output regions to draw them, and merge vertically stacked regions of equal X
' and width. Dispose frees the System.Drawing.Region array and releases the manager, after which
' methods that use either will throw.
Imports System.Drawing
Imports Braretix.Gpl.Graphics.Edit.Enums
Imports Braretix.Gpl.Graphics.Shapes
Imports Braretix.Gpl.Graphics.Shapes.Ports
Imports Braretix.Gpl.Graphics.Utils
Imports NLog

Namespace Edit.Links.Regions
Partial Public Class RegionManager
  Implements IDisposable

#Region "Fields"

#Region "Protected Fields"

  Protected Property Logger As NLog.Logger = LogManager.GetLogger(LoggerNameProvider.Link)

#End Region

#Region "Private Fields"

  ''' <summary>
  ''' One slot per name in Enums.Regions, since the upper bound is the name count minus one. Slots
  ''' are indexed by enum value, so values must run from 0 to count-1.
  ''' </summary>
  Private m_Regions() As System.Drawing.Region = New System.Drawing.Region(System.Enum.GetNames(GetType(Enums.Regions)).Length - 1) {}
  Private WithEvents m_GlobalManager As GlobalManager

#End Region

#End Region

#Region "Properties"

  ''' <summary>
  ''' After Dispose the array is Nothing and this getter throws.
  ''' </summary>
  Default Public ReadOnly Property Region(ByVal index As Enums.Regions) As System.Drawing.Region
    Get
      Return m_Regions(index)
    End Get
  End Property

#End Region

#Region "Methods"

#Region "Public Methods"

  Public Sub New(ByVal value As GlobalManager)
    Me.m_GlobalManager = value
  End Sub

  ''' <summary>
  ''' A second call skips the loop because m_Regions is already Nothing; the GlobalManager is only
  ''' released here, not disposed.
  ''' </summary>
  Public Sub Dispose() Implements IDisposable.Dispose
    If m_Regions IsNot Nothing Then
      For Each index As Enums.Regions In System.Enum.GetValues(GetType(Enums.Regions))
        If m_Regions(index) IsNot Nothing Then
          m_Regions(index).Dispose()
          m_Regions(index) = Nothing
        End If
      Next
      m_Regions = Nothing
    End If
    Me.m_GlobalManager = Nothing
  End Sub

#Region "Selection Methods"

  ''' <summary>
  ''' Replaces the selection with shape only when shape is not yet selected; an already selected
  ''' shape leaves the whole selection unchanged, and Nothing clears it. isUpdated_ records whether
  ''' the list changed but is not returned.
  ''' </summary>
  Public Sub ExchangeSelection(ByVal ItemsList As ShapeSelectCollection, ByVal shape As Shape)
    Dim isUpdated_ As Boolean = shape IsNot Nothing
    If isUpdated_ Then
      isUpdated_ = Not ItemsList.Contains(shape)
      If isUpdated_ Then
        ItemsList.Clear()
        ItemsList.Add(shape)
      End If
    Else
      ItemsList.Clear()
    End If
  End Sub

  Public Sub UnionSelection(ByVal ItemsList As ShapeSelectCollection, ByVal shape As Shape)
    If shape IsNot Nothing Then
      If Not ItemsList.Contains(shape) Then
        ItemsList.Add(shape)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Presence is tested through link.LogicLink, while the Link itself is what gets added.
  ''' </summary>
  Public Sub UnionSelection(ByVal ItemsList As LinkDictionary, ByVal link As Link)
    If link IsNot Nothing Then
      If Not ItemsList.Contains(link.LogicLink) Then
        ItemsList.Add(link)
      End If
    End If
  End Sub

  Public Sub UnionSelection(ByVal ItemsList1 As ShapeSelectCollection, ByVal ItemsList2 As List(Of Shape))
    For Each item As Shape In ItemsList2
      If Not ItemsList1.Contains(item) Then
        ItemsList1.Add(item)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Each link added from ItemsList2 is also brought to the front of the global link list; links
  ''' already selected keep their place.
  ''' </summary>
  Public Sub UnionSelection(ByVal ItemsList1 As LinkDictionary, ByVal ItemsList2 As LinkDictionary)
    For Each item As Link In ItemsList2
      If Not ItemsList1.Contains(item) Then
        m_GlobalManager.Links.BringToFront(item)
        ItemsList1.Add(item)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Membership is decided against ItemsList1 before any change, then removals and additions run in
  ''' separate passes; {A,B} toggled with {B,C} ends as {A,C}.
  ''' </summary>
  Public Sub XorSelection(ByVal ItemsList1 As ShapeSelectCollection, ByVal ItemsList2 As List(Of Shape))
    Dim items1 As New List(Of Shape)
    Dim items2 As New List(Of Shape)
    For Each item As Shape In ItemsList2
      If ItemsList1.Contains(item) Then
        items2.Add(item)
      Else
        items1.Add(item)
      End If
    Next
    For Each item As Shape In items2
      ItemsList1.Remove(item)
    Next
    items2.Clear()
    items2 = Nothing
    For Each item As Shape In items1
      ItemsList1.Add(item)
    Next
    items1.Clear()
    items1 = Nothing
  End Sub

  Public Sub XorSelection(ByVal ItemsList As ShapeSelectCollection, ByVal shape As Shape)
    If shape IsNot Nothing Then
      If ItemsList.Contains(shape) Then
        ItemsList.Remove(shape)
      Else
        ItemsList.Add(shape)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Adds shape only if it is absent and ignores Nothing, exactly as UnionSelection.
  ''' </summary>
  Public Sub AddSelection(ByVal ItemsList As ShapeSelectCollection, ByVal shape As Shape)
    Me.UnionSelection(ItemsList, shape)
  End Sub

  ''' <summary>
  ''' Same two-pass toggle as the shape overload, using temporary LinkDictionary buffers; unlike
  ''' UnionSelection it does not bring added links to the front.
  ''' </summary>
  Public Sub XorSelection(ByVal ItemsList1 As LinkDictionary, ByVal ItemsList2 As LinkDictionary)
    Dim items1 As New LinkDictionary(Nothing, False)
    Dim items2 As New LinkDictionary(Nothing, False)
    For Each item As Link In ItemsList2
      If ItemsList1.Contains(item) Then
        items2.Add(item)
      Else
        items1.Add(item)
      End If
    Next
    For Each item As Link In items2
      ItemsList1.Remove(item)
    Next
    items2.Clear()
    items2 = Nothing
    For Each item As Link In items1
      ItemsList1.Add(item)
    Next
    items1.Clear()
    items1 = Nothing
  End Sub

#End Region

#End Region

#Region "Friend Methods"

  ''' <summary>
  ''' Disposes every region in items and then empties the collection; Nothing is ignored.
  ''' GetRegionCollection passes the leftovers of splitting and merging here.
  ''' </summary>
  Friend Sub DisposeRemovedList(ByVal items As RegionCollection)
    If items IsNot Nothing Then
      For Each item As RegionRectangle In items
        item.Dispose()
      Next
      items.Clear()
    End If
  End Sub

  ''' <summary>
  ''' Draws the first global region whose IsVisible accepts the mouse event, together with all its
  ''' neighbours on every side.
  ''' </summary>
  Friend Sub DrawSelectedRegions(ByVal g As System.Drawing.Graphics, ByVal e As System.Windows.Forms.MouseEventArgs)
    Dim list As New RegionCollection(False)
    Dim selected As RegionRectangle = Nothing
    For Each selected In m_GlobalManager.Regions
      If selected.IsVisible(e) Then
        Exit For
      Else
        ' Resetting on a miss leaves selected as Nothing when no region matches, because the loop
        ' variable keeps its last assigned value.
        selected = Nothing
      End If
    Next
    If selected IsNot Nothing Then
      For Each side As Sides In System.Enum.GetValues(GetType(Sides))
        For Each item As RegionRectangle In selected.Regions(side)
          list.Add(item)
        Next
      Next
      list.Add(selected)
      Me.DrawRegions(g, list)
    End If
  End Sub

  ''' <summary>
  ''' Breadth-first walk down Bottom links from the shape's output regions. Each level's neighbours
  ''' are collected for drawing and become the next level, so the start regions themselves are not
  ''' drawn. The walk stops once a level has no Bottom neighbours.
  ''' </summary>
  Friend Sub DrawBottomOutputRegions(ByVal g As System.Drawing.Graphics, ByVal shape As Shape)
    Dim list As New RegionCollection(False)
    Dim items As RegionCollection = shape.OutputRegionCollection
    While items.Count > 0
      Dim _items As RegionCollection = New RegionCollection(False)
      For Each item As RegionRectangle In items
        If (item.Regions(Sides.Bottom).Count > 0) Then
          For Each _item As RegionRectangle In item.Regions(Sides.Bottom)
            list.Add(_item)
            _items.Add(_item)
          Next
        End If
      Next
      ' Only the temporary level collections are cleared; the shape's own collection must stay
      ' intact.
      If items IsNot shape.OutputRegionCollection Then items.Clear()
      items = _items
    End While
    Me.DrawRegions(g, list)
  End Sub

  ''' <summary>
  ''' Same walk as DrawBottomOutputRegions, but it follows Top links from the input regions.
  ''' </summary>
  Friend Sub DrawTopInputRegions(ByVal g As System.Drawing.Graphics, ByVal shape As Shape)
    Dim list As New RegionCollection(False)
    Dim items As RegionCollection = shape.InputRegionCollection
    While items.Count > 0
      Dim _items As RegionCollection = New RegionCollection(False)
      For Each item As RegionRectangle In items
        If (item.Regions(Sides.Top).Count > 0) Then
          For Each _item As RegionRectangle In item.Regions(Sides.Top)
            list.Add(_item)
            _items.Add(_item)
          Next
        End If
      Next
      If items IsNot shape.InputRegionCollection Then items.Clear()
      items = _items
    End While
    Me.DrawRegions(g, list)
  End Sub

  ''' <summary>
  ''' Same walk upward through Top links, but it starts from the output regions.
  ''' </summary>
  Friend Sub DrawTopOutputRegions(ByVal g As System.Drawing.Graphics, ByVal shape As Shape)
    Dim list As New RegionCollection(False)
    Dim items As RegionCollection = shape.OutputRegionCollection
    While items.Count > 0
      Dim _items As RegionCollection = New RegionCollection(False)
      For Each item As RegionRectangle In items
        If (item.Regions(Sides.Top).Count > 0) Then
          For Each _item As RegionRectangle In item.Regions(Sides.Top)
            list.Add(_item)
            _items.Add(_item)
          Next
        End If
      Next
      If items IsNot shape.OutputRegionCollection Then items.Clear()
      items = _items
    End While
    Me.DrawRegions(g, list)
  End Sub

#End Region

#Region "Private Methods"

  ''' <summary>
  ''' Rewires the outer neighbours of a merged vertical chain. Regions above rgTop and below
  ''' rgBottom drop their link to it and link to newRegion instead, and newRegion gets the reverse
  ''' links.
  ''' </summary>
  Private Sub UpdateNeighbors(ByVal rgTop As RegionRectangle, _
                        ByVal rgBottom As RegionRectangle, _
                        ByVal newRegion As RegionRectangle)
    Dim item As RegionRectangle
    For Each item In rgTop.Regions(Sides.Top)
      item.Regions(Sides.Bottom).Remove(rgTop)
      item.AddRegion(Sides.Bottom, newRegion)
      newRegion.AddRegion(Sides.Top, item)
    Next
    For Each item In rgBottom.Regions(Sides.Bottom)
      item.Regions(Sides.Top).Remove(rgBottom)
      item.AddRegion(Sides.Top, newRegion)
      newRegion.AddRegion(Sides.Bottom, item)
    Next
  End Sub

  ''' <summary>
  ''' Equal left edge and width let two stacked regions form one rectangle. Vertical contact is not
  ''' checked here; it comes from the Bottom-neighbour relation at the call site.
  ''' </summary>
  Private Function IsFusionable(ByVal rect1 As Rectangle, _
                               ByVal rect2 As Rectangle) As Boolean
    Return (rect1.X = rect2.X AndAlso rect1.Width = rect2.Width)
  End Function

  ''' <summary>
  ''' Picks the input or output collection by port type and returns the first region containing the
  ''' port location; other port types, or no hit, give Nothing.
  ''' </summary>
  Private Function GetRegionRectangle(ByVal port As Port, _
                                      ByVal shape As Shape) As RegionRectangle
    Dim items As RegionCollection
    Select Case port.TypeIndex
      Case ShapeTypes.InputPort
        items = shape.InputRegionCollection
      Case ShapeTypes.OutputPort
        items = shape.OutputRegionCollection
      Case Else
        Return Nothing
    End Select
    For Each item As RegionRectangle In items
      If item.IsVisible(port.Location) Then
        Return item
      End If
    Next
    Return Nothing
  End Function

  Private Function GetInitialRectangle() As Rectangle
    Return m_GlobalManager.WorkingRectangle
  End Function

  ''' <summary>
  ''' Merges each vertical chain whose members each have exactly one Bottom neighbour with the same
  ''' X and width. IsTraited, Next and Previous are scratch state and are reset first. Returns the
  ''' regions taken out of list, which the caller must dispose.
  ''' </summary>
  Private Function OptimizeNumberRegion(ByVal list As RegionCollection) _
    As RegionCollection
    Dim items As New RegionCollection(False)
    Dim removed As New RegionCollection(False)

    For Each item As RegionRectangle In list
      item.IsTraited = False
      item.Next = Nothing
      item.Previous = Nothing
    Next

    ' Links a region to its only Bottom neighbour when the two are fusible, so every chain member
    ' except the last is queued in items.
    For Each itemTop As RegionRectangle In list
      If itemTop.Regions(Sides.Bottom).Count = 1 Then
        Dim itemBottom As RegionRectangle = _
            itemTop.Regions(Sides.Bottom).Item(0)
        If Me.IsFusionable(itemTop.Bounds, itemBottom.Bounds) Then
          itemTop.Next = itemBottom
          itemBottom.Previous = itemTop
          itemTop.IsTraited = True
          items.Add(itemTop)
        End If
      End If
    Next
    For Each item As RegionRectangle In items
      ' Chain members passed on earlier walks have IsTraited cleared, so each chain is merged
      ' once; with A over B over C, A and B are queued, A's pass merges A..C, and B is skipped.
      If item.IsTraited Then
        Dim itemTop As RegionRectangle = item
        ' Walks up to the chain head, removing every member passed on the way.
        While (itemTop.Previous IsNot Nothing)
          itemTop.IsTraited = False
          list.Remove(itemTop)
          removed.Add(itemTop)
          itemTop = itemTop.Previous
        End While
        Dim itemBottom As RegionRectangle = item.Next
        While (itemBottom.Next IsNot Nothing)
          itemBottom.IsTraited = False
          list.Remove(itemBottom)
          removed.Add(itemBottom)
          itemBottom = itemBottom.Next
        End While
        ' The height spans from the head's top to the tail's bottom; a head at Y=0 and a tail at
        ' Y=30 with Height=20 give 50.
        Dim height As Integer = _
            itemBottom.Bounds.Y + itemBottom.Bounds.Height - itemTop.Bounds.Y
        Dim newItem As New RegionRectangle( _
            New Rectangle(itemTop.Bounds.Location, _
                          New Size(itemTop.Bounds.Width, height)), _
            m_GlobalManager)
        Me.UpdateNeighbors(itemTop, itemBottom, newItem)
        itemTop.IsTraited = False
        itemBottom.IsTraited = False
        removed.Add(itemTop)
        removed.Add(itemBottom)
        ' The head and tail leave the list here; the middle members were already removed during
        ' the walks.
        list.Remove(itemTop)
        list.Remove(itemBottom)
        list.Add(newItem)
      End If
    Next
    items.Clear()
    Return removed
  End Function

  Private Function GetBlockRegionRectangle( _
         ByVal rect As Rectangle) As Rectangle
    ' Integer division: if MinDistance were 15, the margin would be 7 and the rectangle would grow
    ' by 14 in each dimension.
    Dim value As Integer = (Link.MinDistance \ 2)
    Return New Rectangle(rect.X - value, _
                         rect.Y - value, _
                         rect.Width + 2 * value, _
                         rect.Height + 2 * value)
  End Function

#End Region

#End Region

End Class
End Namespace
