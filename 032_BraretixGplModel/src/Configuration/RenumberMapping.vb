Namespace Configuration
  ''' <summary>
  ''' Represents a set of resources mapping (I.E: unique resource index -> conflicting resource index) for a given resource type.
  ''' </summary>
  Public Class RenumberMapping
    ''' <summary>
    ''' Gets the resource type associated with the mapping.
    ''' </summary>
    Public ReadOnly Property ResourceType As Type

    ''' <summary>
    ''' Gets the resources mapping: Keys are unique resource index, values are conflicting resource indexes.
    ''' </summary>
    Public ReadOnly Property Mapping As Dictionary(Of Integer, Integer)

    ''' <summary>
    ''' Initializes a new instance of the <see cref="RenumberMapping"/> class.
    ''' </summary>
    ''' <param name="resourceType">Resource type on which the mapping is applicable.</param>
    Public Sub New(resourceType As Type)
      Me.ResourceType = resourceType
      Me.Mapping = New Dictionary(Of Integer, Integer)
    End Sub

    ''' <summary>
    ''' Merges the mapping with the specified newMapping.
    ''' </summary>
    ''' <param name="newMapping">New mapping to apply.</param>
    Public Sub MergeMapping(newMapping As Dictionary(Of Integer, Integer))

      ' Duplicate targets are rejected before any state changes, so a failed merge leaves the
      ' current mapping untouched.
      If Not IsListUniqueValueSet(newMapping.Values) Then
        Throw New InvalidConstraintException("Invalid mapping found: The resource mapping are not uniquely defined")
      End If

      ' Current values are unique, so this inversion loses no entries.
      Dim reverseMapping = GetReverseMapping(Me.Mapping)

      ' The backing field is replaced, so anyone holding the old Mapping reference keeps the
      ' pre-merge dictionary.
      Me._Mapping = New Dictionary(Of Integer, Integer)

      For Each element In newMapping
        ' Chains renumberings: with existing {1→5} and new {5→7}, the result holds 1→7.
        If reverseMapping.ContainsKey(element.Key) Then
          Me.Mapping(reverseMapping(element.Key)) = element.Value
          reverseMapping.Remove(element.Key)
        Else
          Me.Mapping(element.Key) = element.Value
        End If
      Next

      ' Existing entries whose target was not renumbered again are restored unchanged.
      For Each element In reverseMapping
        Me.Mapping(element.Value) = element.Key
      Next

      ' Remove null mapping elements
      RemoveNullMappingElements()
    End Sub

#Region "Implementation"

    Private Function GetReverseMapping(mapping As Dictionary(Of Integer, Integer)) As Dictionary(Of Integer, Integer)

      Dim reverseMapping As New Dictionary(Of Integer, Integer)

      For Each element In mapping
        reverseMapping(element.Value) = element.Key
      Next

      Return reverseMapping
    End Function

    ''' <summary>
    ''' True when no value repeats; an empty sequence counts as unique. For {3,3,4} the count is 3
    ''' but the set has 2, so the result is False.
    ''' </summary>
    Private Function IsListUniqueValueSet(elements As IEnumerable(Of Integer)) As Boolean

      Dim valueSet As New Dictionary(Of Integer, Integer)

      For Each element In elements
        valueSet(element) = element
      Next

      Return elements.ToList().Count = valueSet.Count
    End Function

    ''' <summary>
    ''' Keys are collected first because removing from a Dictionary while enumerating it throws.
    ''' Merging {1→5} with {5→1} yields 1→1, which is dropped here.
    ''' </summary>
    Private Sub RemoveNullMappingElements()

      Dim nullElements = New List(Of Integer)

      For Each element In Me.Mapping
        If element.Key = element.Value Then
          nullElements.Add(element.Key())
        End If
      Next

      For Each element In nullElements
        Me.Mapping.Remove(element)
      Next
    End Sub

#End Region

  End Class
End Namespace
