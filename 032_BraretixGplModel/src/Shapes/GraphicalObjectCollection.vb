Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Shared.Collections

Namespace Shapes

  ''' <summary>
  ''' A list of graphical objects (shapes, links, ports...), such as a selection or a code snippet.
  ''' </summary>
  <Serializable()> _
  Public Class GraphicalObjectCollection
    Inherits PowerList(Of IGraphicalObject)

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ByVal objects As IEnumerable(Of IGraphicalObject))
      MyBase.New()
      AddRange(objects)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Returns the smallest rectangle holding the bounds of every object; an empty rectangle for
    ''' an empty collection.
    ''' </summary>
    Public Function GetBounds() As Rectangle
      Dim bounds As Rectangle = Rectangle.Empty
      For Each obj As IGraphicalObject In Me
        If bounds.IsEmpty Then
          bounds = obj.Bounds
        Else
          bounds = Rectangle.Union(bounds, obj.Bounds)
        End If
      Next
      Return bounds
    End Function

    ''' <summary>
    ''' Returns the objects of the collection that are of the given type, in collection order.
    ''' </summary>
    Public Function GetObjectsOfType(Of T)() As List(Of T)
      Return Me.OfType(Of T)().ToList()
    End Function

    Public Sub SortByHorizontalLocation(ByVal ascending As Boolean)
      Sort(New GraphicalObjectLocationComparer(True, ascending))
    End Sub

    Public Sub SortByVerticalLocation(ByVal ascending As Boolean)
      Sort(New GraphicalObjectLocationComparer(False, ascending))
    End Sub

  End Class

  ''' <summary>
  ''' Orders graphical objects by their location: by left (horizontal) or top (vertical) first, then
  ''' by the other coordinate.
  ''' </summary>
  Public Class GenericGraphicalObjectLocationComparer(Of T As IGraphicalObject)
    Implements IComparer(Of T)

    Private m_HorizontalComparison As Boolean
    Private m_Ascending As Boolean

    Public Sub New(ByVal horizontalComparison As Boolean, ByVal ascending As Boolean)
      m_HorizontalComparison = horizontalComparison
      m_Ascending = ascending
    End Sub

    Public Overridable Function Compare(ByVal x As T, ByVal y As T) As Integer Implements IComparer(Of T).Compare
      Dim result As Integer
      If m_HorizontalComparison Then
        result = x.Left.CompareTo(y.Left)
        If result = 0 Then result = x.Top.CompareTo(y.Top)
      Else
        result = x.Top.CompareTo(y.Top)
        If result = 0 Then result = x.Left.CompareTo(y.Left)
      End If
      Return If(m_Ascending, result, -result)
    End Function

  End Class

  Public Class GraphicalObjectLocationComparer
    Inherits GenericGraphicalObjectLocationComparer(Of IGraphicalObject)

    Public Sub New(ByVal horizontalComparison As Boolean, ByVal ascending As Boolean)
      MyBase.New(horizontalComparison, ascending)
    End Sub

  End Class

End Namespace
