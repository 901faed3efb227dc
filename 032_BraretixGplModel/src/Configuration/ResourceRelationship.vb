' Represents a typed, directed link between two ResourceUsageInfo objects, with a text form used
' to save and restore it. ResourceRelationshipCollection stores these links and matches resources
' by reference. IsRelationAllowed applies the ownership rules, and removing an ownership link
' updates the target's Active flag. Every insert or removal notifies both endpoints through
' OnInserted and OnRemoved, so plain Add and Remove calls keep the resources informed.
Namespace Configuration
  Public Class ResourceRelationship
    Private m_FromResource As ResourceUsageInfo
    Private m_ToResource As ResourceUsageInfo
    Private m_Type As ResourceRelationshipType

    Public ReadOnly Property FromResource() As ResourceUsageInfo
      Get
        Return m_FromResource
      End Get
    End Property

    Public ReadOnly Property ToResource() As ResourceUsageInfo
      Get
        Return m_ToResource
      End Get
    End Property

    Public ReadOnly Property Type() As ResourceRelationshipType
      Get
        Return m_Type
      End Get
    End Property

    Public Sub New(ByVal fromResource As ResourceUsageInfo, ByVal toResource As ResourceUsageInfo, ByVal type As ResourceRelationshipType)
      m_FromResource = fromResource
      m_ToResource = toResource
      m_Type = type
    End Sub

    Friend Function GetTextToSerialize() As String
      ' Example: source type Ns.A from assembly Asm at index 3, target Ns.B from Asm at index 5,
      ' and type value 2 produce "Ns.A, Asm:3/Ns.B, Asm:5/2".
      Return String.Format("{0}, {1}:{2}/{3}, {4}:{5}/{6}",
        m_FromResource.GetType().FullName, m_FromResource.GetType().Assembly.GetName().Name, m_FromResource.Index,
        m_ToResource.GetType().FullName, m_ToResource.GetType().Assembly.GetName().Name, m_ToResource.Index, CInt(m_Type))
    End Function

    Friend Shared Function FromSerializedText(ByVal text As String, ByVal resourceContainer As IResourceContainer) As ResourceRelationship
      ' Parses the format of GetTextToSerialize: '/' splits it into source, target and type, then
      ' ':' splits each endpoint into its assembly-qualified type name and index; any other part
      ' count gives Nothing.
      Dim splits As String() = text.Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)
      If splits.Length <> 3 Then
        Return Nothing
      End If
      Dim fromResourceParams As String() = splits(0).Split(New Char() {":"c}, StringSplitOptions.RemoveEmptyEntries)
      Dim toResourceParams As String() = splits(1).Split(New Char() {":"c}, StringSplitOptions.RemoveEmptyEntries)
      If fromResourceParams.Length <> 2 OrElse toResourceParams.Length <> 2 Then
        Return Nothing
      End If
      ' Lookups ignore case and do not throw; an unknown type gives Nothing. A non-numeric index
      ' still throws from CInt, since it is converted before the type check.
      Dim fromType As System.Type = System.Type.GetType(fromResourceParams(0), False, True)
      Dim toType As System.Type = System.Type.GetType(toResourceParams(0), False, True)
      Dim fromIndex As Integer = CInt(fromResourceParams(1))
      Dim toIndex As Integer = CInt(toResourceParams(1))
      If fromType Is Nothing OrElse toType Is Nothing Then
        Return Nothing
      End If

      Dim fromResource As ResourceUsageInfo = resourceContainer.GetResource(fromType, fromIndex)
      Dim toResource As ResourceUsageInfo = resourceContainer.GetResource(toType, toIndex)
      ' The trailing integer is cast straight to the enum, without a range check.
      Dim relationshipType As ResourceRelationshipType = CType(CInt(splits(2)), ResourceRelationshipType)
      Return New ResourceRelationship(fromResource, toResource, relationshipType)
    End Function

    ''' <summary>
    ''' Returns whether the relation generates ownership
    ''' </summary>
    Public Function IsOwnershipRelation() As Boolean
      ' None and any other type are not ownership relations.
      Return (Type = ResourceRelationshipType.MutualOwnership OrElse Type = ResourceRelationshipType.SingleOwnership)
    End Function
  End Class

  Public Class ResourceRelationshipCollection
    Inherits [Shared].Collections.PowerList(Of ResourceRelationship)

    ''' <summary>
    ''' Returns all relations where the resource is involved
    ''' </summary>
    Public Function GetAllRelations(ByVal resource As ResourceUsageInfo) As List(Of ResourceRelationship)
      ' Matches by reference (Is), not by value equality.
      Dim relations As New List(Of ResourceRelationship)
      For Each relation As ResourceRelationship In Me
        If relation.FromResource Is resource OrElse relation.ToResource Is resource Then
          relations.Add(relation)
        End If
      Next
      Return relations
    End Function

    ''' <summary>
    ''' Returns all relations with the specified resource as source
    ''' </summary>
    Public Function GetRelationsAsSource(ByVal fromResource As ResourceUsageInfo) As List(Of ResourceRelationship)
      Dim relations As New List(Of ResourceRelationship)
      For Each relation As ResourceRelationship In Me
        If relation.FromResource Is fromResource Then
          relations.Add(relation)
        End If
      Next
      Return relations
    End Function

    ''' <summary>
    ''' Returns all relations with the specified resource as source and applying the specified type on target
    ''' </summary>
    Public Function GetRelationsAsSource(ByVal fromResource As ResourceUsageInfo, ByVal toResourceType As Type) As List(Of ResourceRelationship)
      Dim relations As New List(Of ResourceRelationship)
      For Each relation As ResourceRelationship In Me
        ' IsAssignableFrom lets derived target types match as well.
        If relation.FromResource Is fromResource AndAlso toResourceType.IsAssignableFrom(relation.ToResource.GetType()) Then
          relations.Add(relation)
        End If
      Next
      Return relations
    End Function

    ''' <summary>
    ''' Returns all relations with the specified resource as target
    ''' </summary>
    Public Function GetRelationsAsTarget(ByVal toResource As ResourceUsageInfo) As List(Of ResourceRelationship)
      Dim relations As New List(Of ResourceRelationship)
      For Each relation As ResourceRelationship In Me
        If relation.ToResource Is toResource Then
          relations.Add(relation)
        End If
      Next
      Return relations
    End Function

    ''' <summary>
    ''' Returns all relations with the specified resource as target and applying the specified type on source
    ''' </summary>
    Public Function GetRelationsAsTarget(ByVal toResource As ResourceUsageInfo, ByVal fromResourceType As Type) As List(Of ResourceRelationship)
      Dim relations As New List(Of ResourceRelationship)
      For Each relation As ResourceRelationship In Me
        If relation.ToResource Is toResource AndAlso fromResourceType.IsAssignableFrom(relation.FromResource.GetType()) Then
          relations.Add(relation)
        End If
      Next
      Return relations
    End Function

    ''' <summary>
    ''' Returns the current relation (if any) between the specified resources
    ''' </summary>
    ''' <returns>The first relation that links both resources, Nothing if none is found</returns>
    ''' <remarks>This method assumes that only one relation can be found from a resource to another</remarks>
    Public Function GetRelation(ByVal fromResource As ResourceUsageInfo, ByVal toResource As ResourceUsageInfo) As ResourceRelationship
      ' Returns the first match in list order; a link in the opposite direction is not found.
      For Each relation As ResourceRelationship In Me
        If relation.FromResource Is fromResource AndAlso relation.ToResource Is toResource Then
          Return relation
        End If
      Next
      Return Nothing
    End Function

    Public Function IsRelationAllowed(ByVal fromResource As ResourceUsageInfo, ByVal toResource As ResourceUsageInfo, ByVal type As ResourceRelationshipType) As Boolean
      ' A None relation is always allowed, whatever links already exist.
      If type = ResourceRelationshipType.None Then
        Return True
      End If

      'Find existing relations on both resources
      Dim fromRelations As List(Of ResourceRelationship) = GetAllRelations(fromResource)
      Dim toRelations As List(Of ResourceRelationship) = GetAllRelations(toResource)

      'Check origin resource to see if can accept a new relation
      For Each relation As ResourceRelationship In fromRelations
        ' A source that takes part in any mutual ownership accepts no new relation.
        If relation.Type = ResourceRelationshipType.MutualOwnership Then
          Return False
        End If
      Next


      For Each relation As ResourceRelationship In toRelations
        'If another relation has an ownership, it is not permitted to add a new relation on target
        If (relation.ToResource Is toResource AndAlso relation.Type = ResourceRelationshipType.SingleOwnership) OrElse relation.Type = ResourceRelationshipType.MutualOwnership Then
          Return False
        End If
      Next

      Return True
    End Function

    Public Sub RemoveRelation(ByVal fromResource As ResourceUsageInfo, ByVal toResource As ResourceUsageInfo)
      Dim relation As ResourceRelationship = GetRelation(fromResource, toResource)
      If relation IsNot Nothing Then
        If relation.IsOwnershipRelation Then
          ' The target stays Active only while it still has users; this is set before the relation
          ' is removed.
          relation.ToResource.Active = (relation.ToResource.ResourceUsers.Count > 0)
        End If
        Remove(relation)
      End If
    End Sub

    Public Sub RemoveRelations(ByVal resource As ResourceUsageInfo)
      ' GetAllRelations returns a separate list, so removing from the collection inside this loop
      ' is safe.
      Dim relations As List(Of ResourceRelationship) = GetAllRelations(resource)
      For Each relation As ResourceRelationship In relations
        If relation.IsOwnershipRelation Then
          relation.ToResource.Active = (relation.ToResource.ResourceUsers.Count > 0)
        End If
        Remove(relation)
      Next
    End Sub

    Protected Overrides Sub OnInserted(ByVal index As Integer, ByVal value As ResourceRelationship)
      ' Both endpoints are told before the base handler runs.
      value.FromResource.NotifyRelationAdded(value)
      value.ToResource.NotifyRelationAdded(value)
      MyBase.OnInserted(index, value)
    End Sub

    Protected Overrides Sub OnRemoved(ByVal index As Integer, ByVal value As ResourceRelationship)
      value.FromResource.NotifyRelationRemoved(value)
      value.ToResource.NotifyRelationRemoved(value)
      MyBase.OnRemoved(index, value)
    End Sub

  End Class
End Namespace
