' Supplies an instruction operand whose number is worked out from a collection each time it is
' read. It yields either the count of items plus an offset, or the zero-based position of one
' element. The collection and element are fixed at construction, while the count mode and offset
' can be switched later.
Namespace Compilation.StackBased
  Public Class CollectionIndexParameter
    Inherits InstructionParameter

    Private m_Collection As IEnumerable
    Private m_Element As Object
    Private m_Size As Integer = 2

    Private m_ReturnCollectionCount As Boolean
    Private m_CollectionCountOffset As Integer

    Public Overrides ReadOnly Property Value As Double
      Get
        ' Count mode walks the whole enumeration on every read, so three items with offset -1 give
        ' 2.
        If m_ReturnCollectionCount Then
          Dim count As Integer
          For Each item In m_Collection
            count += 1
          Next
          Return count + m_CollectionCountOffset
        Else
          Dim index As Integer
          For Each item In m_Collection
            ' Matching is by reference identity, so an equal but distinct object is not found and
            ' -1 is returned.
            If item Is m_Element Then
              Return index
            End If
            index += 1
          Next
          Return -1
        End If
      End Get
    End Property

    Public Overrides ReadOnly Property Size As Integer
      Get
        Return m_Size
      End Get
    End Property

    Public ReadOnly Property Collection As IEnumerable
      Get
        Return m_Collection
      End Get
    End Property

    Public ReadOnly Property Element As Object
      Get
        Return m_Element
      End Get
    End Property

    Public Property ReturnCollectionCount As Boolean
      Get
        Return m_ReturnCollectionCount
      End Get
      Set(value As Boolean)
        m_ReturnCollectionCount = value
      End Set
    End Property

    Public Property CollectionCountOffset As Integer
      Get
        Return m_CollectionCountOffset
      End Get
      Set(value As Integer)
        m_CollectionCountOffset = value
      End Set
    End Property

    Public Sub New(ByVal collection As IEnumerable, ByVal element As Object, ByVal size As Integer)
      m_Collection = collection
      m_Element = element
      m_Size = size
    End Sub
  End Class
End Namespace
