' Reduces an image's colours to a palette of at most maxColors - 1 entries plus one entry for
' transparency, by counting colours in an octree. InitialQuantizePixel passes every pixel to the
' Octree, whose OctreeNodes branch on one bit of red, green and blue per level and keep colour
' sums in their leaves. GetPalette makes the Octree merge nodes until the leaf count fits, then
' numbers the leaves depth-first. QuantizePixel follows each pixel's bit path down to a leaf and
' returns that leaf's number. Those numbers are set only by GetPalette, so it has to run before
' QuantizePixel.
Imports System.Drawing
Imports System.Drawing.Imaging

Namespace Tools

  ''' <summary>
  ''' Octree colour quantizer: builds a tree of the colours seen (maxColorBits levels deep), merges
  ''' the deepest nodes until at most maxColors - 1 leaves remain, and uses the leaves' mean colours
  ''' as the palette. Index maxColors is left for fully transparent pixels.
  ''' </summary>
  Public Class OctreeQuantizer
    Inherits Quantizer

    Private m_Octree As Octree
    Private m_MaxColors As Integer

    ''' <summary>
    ''' The checks keep the transparent index maxColors within a byte and leave room for at least
    ''' one colour; maxColorBits is the tree depth, one level per bit of an 8-bit channel.
    ''' </summary>
    Public Sub New(ByVal maxColors As Integer, ByVal maxColorBits As Integer)
      MyBase.New(False)
      If maxColors > 255 OrElse maxColors < 2 Then Throw New ArgumentOutOfRangeException("maxColors", maxColors, "The number of colors should be between 2 and 255.")
      If maxColorBits < 1 OrElse maxColorBits > 8 Then Throw New ArgumentOutOfRangeException("maxColorBits", maxColorBits, "This should be between 1 and 8.")
      m_Octree = New Octree(maxColorBits)
      m_MaxColors = maxColors
    End Sub

    Protected Overrides Sub InitialQuantizePixel(ByVal pixel As Color)
      m_Octree.AddColor(pixel)
    End Sub

    Protected Overrides Function QuantizePixel(ByVal pixel As Color) As Byte
      ' Fully transparent pixels skip the tree and get the reserved index; with maxColors 16 they
      ' map to 16, while colours use indices 0 to 14.
      If pixel.A = 0 Then Return CByte(m_MaxColors)
      Return CByte(m_Octree.GetPaletteIndex(pixel))
    End Function

    Protected Overrides Function GetPalette(ByVal original As ColorPalette) As ColorPalette
      ' Reducing to maxColors - 1 leaves keeps every colour index below the transparent one; any
      ' entries between the last colour and that index keep the values of the palette passed in.
      Dim colors As List(Of Color) = m_Octree.Palletize(m_MaxColors - 1)
      For i As Integer = 0 To colors.Count - 1
        original.Entries(i) = colors(i)
      Next
      original.Entries(m_MaxColors) = Color.FromArgb(0, 0, 0, 0)
      Return original
    End Function

#Region " Octree "

    Private Class Octree
      ''' <summary>
      ''' Mask(level) selects the channel bit a node at that level branches on, most significant bit
      ''' first.
      ''' </summary>
      Private Shared ReadOnly Mask As Integer() = {&H80, &H40, &H20, &H10, &H8, &H4, &H2, &H1}

      Private m_Root As OctreeNode
      Private m_MaxColorBits As Integer
      ''' <summary>
      ''' One list per level, 0 to 8, of the nodes that were not leaves when created, in creation
      ''' order; Reduce takes nodes from the deepest non-empty list.
      ''' </summary>
      Private m_Reducible(8) As List(Of OctreeNode)
      Friend LeafCount As Integer

      Public Sub New(ByVal maxColorBits As Integer)
        m_MaxColorBits = maxColorBits
        For i As Integer = 0 To 8
          m_Reducible(i) = New List(Of OctreeNode)
        Next
        m_Root = New OctreeNode(0, maxColorBits, Me)
      End Sub

      ''' <summary>
      ''' Red sets bit 4, green bit 2 and blue bit 1; R=200, G=50, B=255 at level 0 (mask &amp;H80)
      ''' give 4 Or 0 Or 1 = 5.
      ''' </summary>
      Friend Shared Function ChildIndex(ByVal pixel As Color, ByVal level As Integer) As Integer
        Return If((pixel.R And Mask(level)) <> 0, 4, 0) Or If((pixel.G And Mask(level)) <> 0, 2, 0) Or If((pixel.B And Mask(level)) <> 0, 1, 0)
      End Function

      Friend Sub AddReducible(ByVal level As Integer, ByVal node As OctreeNode)
        m_Reducible(level).Add(node)
      End Sub

      Public Sub AddColor(ByVal pixel As Color)
        m_Root.AddColor(pixel, 0)
      End Sub

      Public Function Palletize(ByVal colorCount As Integer) As List(Of Color)
        Do While LeafCount > colorCount
          Me.Reduce()
        Loop
        Dim palette As New List(Of Color)
        Dim index As Integer = 0
        m_Root.ConstructPalette(palette, index)
        Return palette
      End Function

      Public Function GetPaletteIndex(ByVal pixel As Color) As Integer
        Return m_Root.GetPaletteIndex(pixel, 0)
      End Function

      ''' <summary>
      ''' Merges the children of the last reducible node of the deepest level holding one.
      ''' </summary>
      Private Sub Reduce()
        ' Starting at maxColorBits - 1, the deepest level that has non-leaf nodes, ensures that
        ' the merged node's children are already leaves with complete sums. The walk stops at
        ' level 0.
        Dim level As Integer = m_MaxColorBits - 1
        Do While level > 0 AndAlso m_Reducible(level).Count = 0
          level -= 1
        Loop
        Dim list As List(Of OctreeNode) = m_Reducible(level)
        Dim node As OctreeNode = list(list.Count - 1)
        list.RemoveAt(list.Count - 1)
        ' The node becomes one leaf in place of its merged children; merging 3 children when
        ' LeafCount is 10 leaves 8.
        LeafCount -= node.Reduce() - 1
      End Sub
    End Class

    Private Class OctreeNode
      Private m_Leaf As Boolean
      Private m_PixelCount As Integer
      Private m_Red As Integer
      Private m_Green As Integer
      Private m_Blue As Integer
      Private m_Children(7) As OctreeNode
      Private m_PaletteIndex As Integer
      Private m_Tree As Octree
      Private m_ColorBits As Integer

      Public Sub New(ByVal level As Integer, ByVal colorBits As Integer, ByVal tree As Octree)
        m_Tree = tree
        m_ColorBits = colorBits
        ' Nodes at depth colorBits are leaves and count toward LeafCount; shallower nodes are
        ' registered as reducible at their own level.
        m_Leaf = (level = colorBits)
        If m_Leaf Then
          tree.LeafCount += 1
        Else
          tree.AddReducible(level, Me)
        End If
      End Sub

      Public Sub AddColor(ByVal pixel As Color, ByVal level As Integer)
        If m_Leaf Then
          ' Leaves keep running sums, not means, so merging them later takes only additions.
          m_PixelCount += 1
          m_Red += pixel.R
          m_Green += pixel.G
          m_Blue += pixel.B
        Else
          Dim index As Integer = Octree.ChildIndex(pixel, level)
          If m_Children(index) Is Nothing Then m_Children(index) = New OctreeNode(level + 1, m_ColorBits, m_Tree)
          m_Children(index).AddColor(pixel, level + 1)
        End If
      End Sub

      ''' <summary>
      ''' Makes this node a leaf holding its children's colours; returns the number of children merged.
      ''' </summary>
      Public Function Reduce() As Integer
        Dim children As Integer = 0
        For index As Integer = 0 To 7
          If m_Children(index) IsNot Nothing Then
            m_Red += m_Children(index).m_Red
            m_Green += m_Children(index).m_Green
            m_Blue += m_Children(index).m_Blue
            m_PixelCount += m_Children(index).m_PixelCount
            children += 1
            m_Children(index) = Nothing
          End If
        Next
        ' The children are dropped, so lookups stop here and return this node's palette index.
        m_Leaf = True
        Return children
      End Function

      ''' <summary>
      ''' The index is passed ByRef to carry the running count through the recursion, numbering
      ''' leaves in child order 0 to 7. A leaf made by AddColor holds at least one pixel, so the
      ''' integer division has a non-zero divisor.
      ''' </summary>
      Public Sub ConstructPalette(ByVal palette As List(Of Color), ByRef index As Integer)
        If m_Leaf Then
          m_PaletteIndex = index
          index += 1
          palette.Add(Color.FromArgb(m_Red \ m_PixelCount, m_Green \ m_PixelCount, m_Blue \ m_PixelCount))
        Else
          For Each child As OctreeNode In m_Children
            If child IsNot Nothing Then child.ConstructPalette(palette, index)
          Next
        End If
      End Sub

      Public Function GetPaletteIndex(ByVal pixel As Color, ByVal level As Integer) As Integer
        If m_Leaf Then Return m_PaletteIndex
        Dim child As OctreeNode = m_Children(Octree.ChildIndex(pixel, level))
        If child IsNot Nothing Then Return child.GetPaletteIndex(pixel, level + 1)
        ' A colour not seen in the first pass: the first child present.
        For Each other As OctreeNode In m_Children
          ' A colour not seen in the first pass takes the first child present; 0 is returned when
          ' the node has no children.
          If other IsNot Nothing Then Return other.GetPaletteIndex(pixel, level + 1)
        Next
        Return 0
      End Function
    End Class

#End Region

  End Class

End Namespace
