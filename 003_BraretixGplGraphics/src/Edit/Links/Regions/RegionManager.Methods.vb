' Partitions the working rectangle into linked rectangular regions and hands parts of that map to
' shapes. GetRegionCollection starts with one region covering the whole working rectangle. For
' each rectangle from GetMinimumRectangleCollection, it cuts every current region with SplitBy
' into up to four pieces that are linked as neighbours. It then merges vertical runs and disposes
' every discarded region. SetPortRegionCollections and GetTouchedRegionCollection select regions
' next to a block or shape, and DrawRegions paints regions with their coordinates and step paths.
Imports System.Drawing
Imports Braretix.Gpl.Graphics.Edit.Enums
Imports Braretix.Gpl.Graphics.Shapes
Imports Braretix.Gpl.Graphics.Shapes.Blocks

Namespace Edit.Links.Regions
Partial Public Class RegionManager

#Region "Public Methods"

  Public Function SplitBy(ByVal region As RegionRectangle, ByVal shapeRegion As Rectangle) As RegionRectangle()
    ' value is one less than the intersection width, so a region is split only when the overlap
    ' reaches the intersection width in both directions; with width 5, value is 4, and a 4x10
    ' overlap returns Nothing.
    Dim value As Integer = Me.m_GlobalManager.Size(Sizes.Intersection).Width - 1
    ' The shape rectangle is first grown by half of Link.MinDistance on every side, so the cut
    ' keeps that margin around the shape.
    Dim rect As Rectangle = Rectangle.Intersect(region.Bounds, Me.GetBlockRegionRectangle(shapeRegion))
    ' Four slots, each filled by using a Sides value as the array index.
    Dim result As RegionRectangle() = New RegionRectangle(3) {}
    If rect.Width > value AndAlso rect.Height > value Then
      For Each side As Sides In System.Enum.GetValues(GetType(Sides))
        Dim bounds As Rectangle = region.GetRectangle(side, rect)
        ' Each piece is registered on region under its side; empty pieces are detected below with
        ' IsEmpty, not Nothing.
        result(side) = region.AddRegion(side, bounds)
      Next
      ' The piece at index 0 takes the pieces at 1 and 2 as Bottom neighbours and the piece at 3
      ' takes them as Top neighbours; pieces 1 and 2 get the reverse links, but only when they are
      ' not empty.
      If Not result(0).IsEmpty Then
        result(0).AddRegion(Sides.Bottom, result(1))
        result(0).AddRegion(Sides.Bottom, result(2))
      End If
      If Not result(3).IsEmpty Then
        result(3).AddRegion(Sides.Top, result(1))
        result(3).AddRegion(Sides.Top, result(2))
      End If
      If Not result(1).IsEmpty Then
        result(1).AddRegion(Sides.Top, result(0))
        result(1).AddRegion(Sides.Bottom, result(3))
      End If
      If Not result(2).IsEmpty Then
        result(2).AddRegion(Sides.Top, result(0))
        result(2).AddRegion(Sides.Bottom, result(3))
      End If
      ' The split region is disposed here, so a caller must stop using it whenever the result is
      ' not Nothing.
      region.Dispose()
      Return result
    End If
    Return Nothing
  End Function

  ''' <summary>
  ''' Pieces made by one rectangle are added only after that rectangle's loop, so only later
  ''' rectangles split them. Empty pieces and split originals go to removed and are disposed only
  ''' after all cutting ends, followed by the regions merged away by OptimizeNumberRegion.
  ''' </summary>
  Public Function GetRegionCollection() As RegionCollection
    Dim items As New RegionCollection(False)
    Dim newPieces As New RegionCollection(False)
    Dim splitRegions As New RegionCollection(False)
    Dim removed As New RegionCollection(False)
    ' Seed with a single region covering the working rectangle.
    items.Add(New RegionRectangle(Me.GetInitialRectangle(), Me.m_GlobalManager))

    For Each r As Rectangle In Me.m_GlobalManager.GetMinimumRectangleCollection()
      ' items is not changed inside this loop. New pieces and split regions are gathered in
      ' newPieces and splitRegions and applied afterwards, because a collection must not change
      ' while it is enumerated.
      For Each item As RegionRectangle In items
        Dim result As RegionRectangle() = Me.SplitBy(item, r)
        If result IsNot Nothing Then

          For Each side As Sides In System.Enum.GetValues(GetType(Sides))
            If Not result(side).IsEmpty Then
              newPieces.Add(result(side))
            Else
              removed.Add(result(side))
            End If
          Next
          splitRegions.Add(item)
          removed.Add(item)
        End If
      Next

      For Each item As RegionRectangle In newPieces
        items.Add(item)
      Next
      newPieces.Clear()
      For Each item As RegionRectangle In splitRegions
        items.Remove(item)
      Next
      splitRegions.Clear()
    Next
    Me.DisposeRemovedList(removed)
    ' OptimizeNumberRegion edits items in place and returns the regions it replaced.
    Me.DisposeRemovedList(OptimizeNumberRegion(items))
    Return items
  End Function

  Public Sub ClearRegions()
    Me.m_GlobalManager.Regions.Clear()
    For Each item As Shape In Me.m_GlobalManager.Shapes
      item.ClearRegions()
    Next
  End Sub

  ''' <summary>
  ''' Diagnostic painting. Each region is filled with a palette colour and labelled with its bounds
  ''' and index rectangle unless its Weight is 50000000 or more, and its StepPath is stroked as a
  ''' 4-pixel black polyline.
  ''' </summary>
  Public Sub DrawRegions(ByVal g As System.Drawing.Graphics, ByVal list As RegionCollection)
    Dim brushArray() As Brush = New Brush() {Brushes.Sienna, _
                                           Brushes.LightSteelBlue, _
                                           Brushes.Orange, _
                                           Brushes.Aquamarine, _
                                           Brushes.Cyan, _
                                           Brushes.Beige, _
                                           Brushes.Crimson, _
                                           Brushes.Orchid, _
                                           Brushes.SeaGreen, _
                                           Brushes.Thistle, _
                                           Brushes.Tomato, _
                                           Brushes.BlueViolet}
    ' maxIndex is 11 for the twelve brushes; idx cycles 0..10 through Mod maxIndex,
    ' ChooseColorIndex receives idx + 1, and ColorIndex is used 1-based below.
    Dim maxIndex As Integer = brushArray.GetUpperBound(0)
    Dim idx As Integer = 0
    For Each item As RegionRectangle In list
      item.ChooseColorIndex(maxIndex, idx + 1)
      g.FillRectangle(brushArray(item.ColorIndex - 1), item.Bounds)
      Dim str As String = String.Empty
      If item.Weight < 50000000 Then
        Dim rect As RectangleF = item.Bounds
        str = str & String.Format("L={0}, T={1}, R={2}, B={3}{4}", _
                                New String() {CStr(rect.Left), CStr(rect.Top), CStr(rect.Right), CStr(rect.Bottom), _
                                Environment.NewLine})
        ' The float bounds are rounded back to integers before Fields maps them to an index
        ' rectangle.
        rect = _
            Me.m_GlobalManager.Fields.GetIndexRectangle( _
            Rectangle.Round(rect))
        str = str & String.Format("Index: L={0}, T={1}, R={2}, B={3}", _
                                New String() {CStr(rect.Left), CStr(rect.Top), CStr(rect.Right), CStr(rect.Bottom), _
                                Environment.NewLine})

      End If
      g.DrawString(str, _
                   Me.m_GlobalManager.Font, _
                   Brushes.Black, _
                   item.Bounds)
      idx = (idx + 1) Mod maxIndex
    Next

    ' Only the pen is created here, so only the pen is disposed; the Brushes members are shared
    ' system brushes.
    Using myPen As New Pen(Color.Black, 4)
      For Each regionItem As RegionRectangle In list
        Dim path() As Point = regionItem.StepPath
        ' A path needs at least two points to draw a segment.
        If Not path Is Nothing AndAlso _
           path.GetUpperBound(0) > 0 Then
          Dim upper As Integer = path.GetUpperBound(0)
          For idx1 As Integer = 1 To upper
            g.DrawLine(myPen, path(idx1 - 1), path(idx1))
          Next
        End If
      Next
    End Using
  End Sub

  ''' <summary>
  ''' Gives each block the regions at its left edge as input regions and those at its right edge as
  ''' output regions, after dropping its previous collections; non-Block shapes are skipped. rect
  ''' extends the link bounds left by space only, and rectOut extends them right only: X=100, W=40
  ''' and space=10 give 90..140 and 100..150. Because of ElseIf, a region touching both becomes an
  ''' input region.
  ''' </summary>
  Public Sub SetPortRegionCollections(ByVal blockList As ShapeCollection, ByVal regionList As RegionCollection)
    Dim space As Integer = Me.m_GlobalManager.Size(Sizes.Intersection).Width
    For Each singleItem As Shape In blockList
      Dim blockItem As Block = TryCast(singleItem, Block)
      If blockItem IsNot Nothing Then
        blockItem.DisposeRegionCollections()
        Dim rect As Rectangle = blockItem.GetBoundsForLink()
        Dim rectOut As Rectangle = rect
        rect.X -= space
        rect.Width += space
        rectOut.Width += space

        For Each item As RegionRectangle In regionList
          If item.IntersectWith(rect) Then
            blockItem.UpdateInputRegion(item)
          ElseIf item.IntersectWith(rectOut) Then
            blockItem.UpdateOutputRegion(item)
          End If
        Next
      End If
    Next
  End Sub

  ''' <summary>
  ''' Returns the region objects that meet the shape's link bounds grown by the intersection width
  ''' on every side; bounds (100,50,40,20) with width 10 become (90,40,60,40).
  ''' </summary>
  Public Function GetTouchedRegionCollection(ByVal shape As Shape, ByVal list As RegionCollection) As RegionCollection
    Dim intersectionWidth As Integer = Me.m_GlobalManager.Size(Sizes.Intersection).Width
    Dim rect As Rectangle = shape.GetBoundsForLink()
    rect.X -= intersectionWidth
    rect.Y -= intersectionWidth
    rect.Width += 2 * intersectionWidth
    rect.Height += 2 * intersectionWidth
    Dim items As New RegionCollection(False)
    For Each item As RegionRectangle In list
      If item.IntersectWith(rect) Then
        items.Add(item)
      End If
    Next
    Return items
  End Function

#End Region

End Class
End Namespace
