Namespace Configuration
    ''' <summary>
    ''' Store a list of resource to renumber information
    ''' </summary>
    Public Class ResourceRenumberInfoColllection
        Inherits List(Of ResourceRenumberInfo)

        ''' <summary>
        ''' Initialize the collection with resource renumbering informations
        ''' </summary>
        ''' <param name="items">Resource renumbering information to add to the collection</param>
        Public Sub New(ParamArray items As ResourceRenumberInfo())
            ' ParamArray called with no arguments gives an empty array, so nothing is added.
            If (items.Length > 0) Then
                Me.AddRange(items)
            End If
        End Sub

        ''' <summary>
        ''' Get the resources from the resource renumber collection of a specified type
        ''' </summary>
        ''' <param name="resourceType">Type of which to get resources</param>
        ''' <returns>List of resources</returns>
        Public Function GetResources(resourceType As System.Type) As List(Of ResourceUsageInfo)
            Dim resources As New List(Of ResourceUsageInfo)

            For Each item As ResourceRenumberInfo In Me
                ' Exact type match only: resources of types derived from resourceType are left
                ' out.
                If (item.Resource.GetType() Is resourceType) Then
                    resources.Add(item.Resource)
                End If
            Next item

            Return resources
        End Function

        ''' <summary>
        ''' Get a resource index mapping
        ''' </summary>
        ''' <param name="resourceType">Type of which to get resource indexes</param>
        ''' <returns>Resource index</returns>
        Public Function GetResourceIndexesMapping(resourceType As System.Type) As Dictionary(Of Integer, Integer)
            Dim resources As New Dictionary(Of Integer, Integer)

            For Each item As ResourceRenumberInfo In Me
                If (item.Resource.GetType() Is resourceType) Then
                    ' Maps the current index to a zero-based new index, since NewNumber is
                    ' one-based: NewNumber 3 gives 2. If two entries share an index, the last one
                    ' wins without an error.
                    resources(item.Resource.Index) = item.NewNumber - 1
                End If
            Next item

            Return resources
        End Function

        ''' <summary>
        ''' Determine if all the resources of the collection are of the same type
        ''' </summary>
        ''' <returns>True if the resource renumber collection contains resources of the sema type, False otherwise</returns>
        Public Function AreAllResourcesSameType() As Boolean
            ' An empty or single-item collection counts as all one type.
            If (Me.Count <= 1) Then
                Return True
            End If

            ' The first item sets the reference type, and every item is compared against it by
            ' exact type.
            Dim currentType As System.Type = Me.Item(0).Resource.GetType()
            For Each resource As ResourceRenumberInfo In Me
                If (resource.Resource.GetType() IsNot currentType) Then
                    Return False
                End If
            Next resource

            Return True
        End Function

        ''' <summary>
        ''' Check if the resource renumber collection contains a specified type
        ''' </summary>
        ''' <param name="type">Type to look for</param>
        ''' <returns>True if the type is contained in this instance, False otherwise</returns>
        Public Function ContainsType(type As System.Type)
            ' Exact type comparison, as in GetResources, so derived types do not match.
            Return Me.Where(Function(member) member.Resource.GetType() Is type).FirstOrDefault() IsNot Nothing
        End Function
    End Class
End Namespace
