Imports Braretix.Shared.Properties

Namespace ObjectTree
Public Class MultiplePropertyContainerExclusionsHelper

#Region "Public shared methods"

#Region "Container properties methods"
    ''' <summary>
    ''' Returns Nothing for an absent name, and callers treat that as a missing property.
    ''' </summary>
    Public Shared Function TryGetContainerProperty(ByVal container As IObjectPropertyContainer, ByVal propertyName As String) As ObjectProperty
        If Not container.Properties.Contains(propertyName) Then Return Nothing
        Return container.Properties(propertyName)
    End Function
#End Region

#Region "Property validity-testing methods"
    Public Shared Function IsPropertyDoingNetworkAccess(ByVal prop As ObjectProperty) As Boolean
        Return prop.HasAttribute(Of NetworkAccessAttribute)()
    End Function

    Public Shared Function IsPropertyMergable(ByVal prop As ObjectProperty) As Boolean
        Dim att As System.ComponentModel.MergablePropertyAttribute = _
                CType(prop.GetAttribute(GetType(System.ComponentModel.MergablePropertyAttribute)), System.ComponentModel.MergablePropertyAttribute)
        ' A property without the attribute counts as mergeable.
        If att Is Nothing Then Return True
        Return att.AllowMerge
    End Function

    Public Shared Function IsPropertyBrowsable(ByVal prop As ObjectProperty) As Boolean
        Dim att As System.ComponentModel.BrowsableAttribute = _
                CType(prop.GetAttribute(GetType(System.ComponentModel.BrowsableAttribute)), System.ComponentModel.BrowsableAttribute)
        ' A property without the attribute counts as browsable.
        If att Is Nothing Then Return True
        Return att.Browsable
    End Function

    Public Shared Function IsPropertyOperational(ByVal prop As ObjectProperty) As Boolean
        Dim att As OperationalAttribute = _
                CType(prop.GetAttribute(GetType(OperationalAttribute)), OperationalAttribute)
        ' A property without the attribute counts as operational.
        If att Is Nothing Then Return True
        Return att.Operational
    End Function

    Public Shared Function IsPropertyOperationDisplayable(ByVal prop As ObjectProperty) As Boolean
        Dim att As OperationalAttribute = _
                CType(prop.GetAttribute(GetType(OperationalAttribute)), OperationalAttribute)
        If att Is Nothing Then Return True
        ' Only the None and SafeReset operation states can be shown. Every other state hides the
        ' property.
        If att.OperationState <> PropertyOperationState.Normal AndAlso att.OperationState <> PropertyOperationState.Meaningless Then Return False
        Return True
    End Function

    Public Shared Function IsPropertyUsingCustomEnumeration(ByVal prop As ObjectProperty) As Boolean
        Return prop.HasAttribute(Of CustomEnumProviderAttribute)()
    End Function

    ''' <summary>
    ''' isRestrictive is assigned on both paths, so the caller's value never survives the call.
    ''' </summary>
    Public Shared Function IsPropertyUsingCustomEnumeration(ByVal prop As ObjectProperty, ByRef isRestrictive As Boolean) As Boolean
        Dim att As CustomEnumProviderAttribute = _
                CType(prop.GetAttribute(GetType(CustomEnumProviderAttribute)), CustomEnumProviderAttribute)
        If att IsNot Nothing Then
            isRestrictive = att.Restrictive
            Return True
        Else
            isRestrictive = False
            Return False
        End If
    End Function

    Public Shared Function IsPropertyContainer(ByVal prop As ObjectProperty) As Boolean
        ' The network check comes before any read of prop.Value, so the value of a network-bound
        ' property is not read here.
        If IsPropertyDoingNetworkAccess(prop) Then
            Return False
        End If
        Return TypeOf prop.Value Is IObjectPropertyContainer
    End Function

    Public Shared Function IsPropertyContainerCollection(ByVal prop As ObjectProperty) As Boolean
        If IsPropertyDoingNetworkAccess(prop) Then
            Return False
        End If
        ' Only values whose exact type is a constructed ObjectPropertyContainerCollection(Of T)
        ' count. A non-generic subclass fails the IsGenericType test.
        If prop.Value Is Nothing OrElse Not prop.Value.GetType.IsGenericType OrElse _
            prop.Value.GetType.GetGenericTypeDefinition IsNot GetType(ObjectPropertyContainerCollection(Of )) Then
            Return False
        End If
        Return True
    End Function

    Public Shared Function TryGetPropertyCustomEnumerationMembers(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)
        Dim att As CustomEnumProviderAttribute
        Dim members As List(Of PropertyEnumMember) = Nothing
        att = prop.GetAttribute(Of CustomEnumProviderAttribute)()
        If att IsNot Nothing Then
            members = att.GetEnumMembers(prop)
        End If
        Return members
    End Function

    ''' <summary>
    ''' isRestrictive is always assigned. Nothing is returned only when the attribute is absent.
    ''' </summary>
    Public Shared Function TryGetPropertyCustomEnumerationMembers(ByVal prop As ObjectProperty, ByRef isRestrictive As Boolean) As List(Of PropertyEnumMember)
        Dim att As CustomEnumProviderAttribute = prop.GetAttribute(Of CustomEnumProviderAttribute)()
        If att IsNot Nothing Then
            isRestrictive = att.Restrictive
            Return att.GetEnumMembers(prop)
        Else
            isRestrictive = False
            Return Nothing
        End If
    End Function

    Public Shared Function TryGetPropertyAsContainer(ByVal prop As ObjectProperty) As IObjectPropertyContainer
        ' Network-bound properties are never returned as containers, so the exclusion walk never
        ' descends into them.
        If IsPropertyDoingNetworkAccess(prop) Then
            Return Nothing
        End If
        Return TryCast(prop.Value, IObjectPropertyContainer)
    End Function

    Public Shared Function TryGetPropertyAsContainerCollection(ByVal prop As ObjectProperty) As List(Of IObjectPropertyContainer)
        ' A network-bound property returns Nothing here, just as a property whose value is not a
        ' container collection does.
        If IsPropertyDoingNetworkAccess(prop) Then
            Return Nothing
        End If
        Dim collection As List(Of IObjectPropertyContainer) = Nothing
        If prop.Value IsNot Nothing AndAlso prop.Value.GetType.IsGenericType AndAlso _
            prop.Value.GetType.GetGenericTypeDefinition Is GetType(ObjectPropertyContainerCollection(Of )) Then
            ' OfType drops null elements and elements that are not containers, so positions in
            ' this list can differ from positions in the original collection.
            collection = New List(Of IObjectPropertyContainer)(CType(prop.Value, System.Collections.IList).OfType(Of IObjectPropertyContainer)())
        End If
        Return collection
    End Function
#End Region

#Region "Property compatibility-testing methods"
    Public Shared Function ArePropertyTypesCompatible(ByVal prop1 As ObjectProperty, ByVal prop2 As ObjectProperty) As Boolean
        Dim isPropContainer As Boolean
        Dim isPropOtherContainer As Boolean
        isPropContainer = IsPropertyContainer(prop1)
        isPropOtherContainer = IsPropertyContainer(prop2)
        If isPropContainer <> isPropOtherContainer Then
            Return False
        End If
        ' Two containers are treated as compatible whatever their concrete types. Their contents
        ' are compared property by property in GetContainerExclusions.
        If isPropContainer Then Return True   'In this case the two properties can be considered of compatible types, as they're both object containers
        Dim isPropContainerCollection As Boolean
        Dim isPropOtherContainerCollection As Boolean
        isPropContainerCollection = IsPropertyContainerCollection(prop1)
        isPropOtherContainerCollection = IsPropertyContainerCollection(prop2)
        If isPropContainerCollection <> isPropOtherContainerCollection Then
            Return False
        End If
        If isPropContainerCollection Then Return True    'In this case the two properties can be considered of compatible types, as they're both object container collections
        ' Type objects are unique per runtime type, so comparing them by reference works as an
        ' equality test.
        If prop1.ValueType IsNot prop2.ValueType Then
            Return False
        End If
        ' A property with a custom enumeration never pairs with one that has none, even when the
        ' value types match.
        If IsPropertyUsingCustomEnumeration(prop1) <> IsPropertyUsingCustomEnumeration(prop2) Then
            Return False
        End If
        Return True
    End Function

    Public Shared Function ArePropertyCustomEnumerationFullyCompatible(ByVal prop1 As ObjectProperty, ByVal prop2 As ObjectProperty) As Boolean
        'Returns True if the two property custon enumerations are fully compatible, meaning that set members
        'present in one are also present in the other according to name. If even one member is missing, we
        'already know we have less than full compatibility.
        If IsPropertyUsingCustomEnumeration(prop1) <> IsPropertyUsingCustomEnumeration(prop2) Then Return False
        Dim members1 As List(Of PropertyEnumMember)
        Dim members2 As List(Of PropertyEnumMember)
        members1 = TryGetPropertyCustomEnumerationMembers(prop1)
        members2 = TryGetPropertyCustomEnumerationMembers(prop2)
        If members1 Is Nothing AndAlso members2 Is Nothing Then Return True
        If members1.Count <> members2.Count Then
            Return False
        End If
        For Each member As PropertyEnumMember In members1
            Dim membMatch As PropertyEnumMember = _
                members2.Find(Function(m As PropertyEnumMember) (String.Compare(m.Name, member.Name) = 0))
            If membMatch Is Nothing Then Return False
        Next
        Return True
    End Function

    Public Shared Function IsPropertyCustomEnumerationMemberCompatible(ByVal sourceProp As ObjectProperty, _
                                                                       ByVal targetProp As ObjectProperty, _
                                                                       ByVal sourcePropMemberValue As Integer, _
                                                                       ByRef compatibleTargetPropMemberValue As Integer) As Boolean
        'Returns True if corresponding custom enumeration members are found for the value, and if the full
        'transfer of member data is guaranteed. In any cases, the applicable custom enumeration member name
        'from the source property is used to locate a matching member in the target property, even if the target
        'property is not otherwise compatible with the source property custom enumeration.
        Dim srcPropMembers As List(Of PropertyEnumMember)
        Dim srcPropApplicableMember As PropertyEnumMember
        Dim targPropMembers As List(Of PropertyEnumMember)
        Dim targPropApplicableMember As PropertyEnumMember
        Dim restrictive As Boolean
        Dim targRestrictive As Boolean
        'Try to get applicable source property custom enumeration member
        srcPropMembers = TryGetPropertyCustomEnumerationMembers(sourceProp, restrictive)
        targPropMembers = TryGetPropertyCustomEnumerationMembers(targetProp, targRestrictive)
        ' If either side has no custom enumeration, this returns False and
        ' compatibleTargetPropMemberValue keeps whatever value the caller passed in.
        If srcPropMembers Is Nothing OrElse targPropMembers Is Nothing Then
            Return False
        End If
        ' The source member is found by its numeric value, but the target member is found by name.
        ' For example, if source "Low" is 1 and target "Low" is 4, then a source value of 1 maps
        ' to 4.
        srcPropApplicableMember = srcPropMembers.Find(Function(m As PropertyEnumMember) (m.NumericValue = sourcePropMemberValue))
        If srcPropApplicableMember Is Nothing Then
            If restrictive OrElse targRestrictive Then
                'If the source or target property has a restrictive custom enumeration, then we can't let a value
                'outside of the applicable set be transferred.
                Return False
            End If
            'If neither property has a restrictive custom enumeration attribute, then we can handle a missing custom
            'enumeration mapping if the custom enums are otherwise compatible (if there is no contract breach)
            If Not ArePropertyCustomEnumerationFullyCompatible(sourceProp, targetProp) Then
                Return False
            End If
            ' The number is passed through unchanged only when neither side is restrictive and
            ' both member sets have the same count and names.
            compatibleTargetPropMemberValue = sourcePropMemberValue
            Return True
        End If
        targPropApplicableMember = targPropMembers.Find(Function(m As PropertyEnumMember) (String.Compare(m.Name, srcPropApplicableMember.Name) = 0))
        If targPropApplicableMember Is Nothing Then
            Return False
        End If
        compatibleTargetPropMemberValue = CInt(targPropApplicableMember.NumericValue)
        Return True
    End Function

    ''' <summary>
    ''' These checks run only on the compared property. The property being edited is not tested
    ''' here.
    ''' </summary>
    Public Shared Function IsPropertyEligibleForDisplay(ByVal prop As ObjectProperty) As Boolean
        If IsPropertyDoingNetworkAccess(prop) Then Return False
        If Not IsPropertyMergable(prop) Then Return False
        If Not IsPropertyBrowsable(prop) Then Return False
        If Not IsPropertyOperationDisplayable(prop) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' For now, display compatibility is the same as type compatibility.
    ''' </summary>
    Public Shared Function ArePropertiesCompatibleForDisplay(ByVal prop1 As ObjectProperty, ByVal prop2 As ObjectProperty) As Boolean
        If Not ArePropertyTypesCompatible(prop1, prop2) Then
            Return False
        End If
        Return True
    End Function
#End Region

#Region "Exclusions based on compatibility/availability in property containers"
    ''' <summary>
    ''' This overload discards the allExcluded result.
    ''' </summary>
    Public Shared Function GetContainerExclusions(ByVal containerToEdit As IObjectPropertyContainer, _
                                                  ByVal containersToCompare As IEnumerable(Of IObjectPropertyContainer)) As List(Of IObjectPropertyContainer)
        Dim allExcluded As Boolean
        Return GetContainerExclusions(containerToEdit, containersToCompare, allExcluded)
    End Function

    Public Shared Function GetContainerExclusions(ByVal containerToEdit As IObjectPropertyContainer, _
                                                  ByVal containersToCompare As IEnumerable(Of IObjectPropertyContainer), _
                                                  ByRef allExcluded As Boolean) As List(Of IObjectPropertyContainer)
        Dim excludedProps As New List(Of IObjectPropertyContainer)
        ' If the container has no properties, this stays True, so the parent property that holds
        ' an empty container gets excluded.
        allExcluded = True   'allExcluded = False will be set if one property is not excluded (as we drill down and recursively exclude properties)
        For Each prop As ObjectProperty In containerToEdit.Properties
            With prop
                Dim exclProp As Boolean = False
                Dim propValContainer As IObjectPropertyContainer = ObjectTree.MultiplePropertyContainerExclusionsHelper.TryGetPropertyAsContainer(prop)
                Dim propValContainers As New List(Of IObjectPropertyContainer)
                Dim propValCollection As List(Of IObjectPropertyContainer) = ObjectTree.MultiplePropertyContainerExclusionsHelper.TryGetPropertyAsContainerCollection(prop)
                Dim propValCollections As New List(Of List(Of IObjectPropertyContainer))
                ' If there are no containers to compare, the loop does not run and the property is
                ' never excluded at this level.
                For Each otherContainer As IObjectPropertyContainer In containersToCompare
                    ' Properties are paired across containers by name only. Types are checked in
                    ' the compatibility test below.
                    Dim otherProp As ObjectProperty = ObjectTree.MultiplePropertyContainerExclusionsHelper.TryGetContainerProperty(otherContainer, .Name) 'Find the same-name property in the other container.
                    If otherProp Is Nothing Then exclProp = True : Exit For   'If not found, the whole property is excluded.
                    If Not ObjectTree.MultiplePropertyContainerExclusionsHelper.IsPropertyEligibleForDisplay(otherProp) Then exclProp = True : Exit For '...susbseqently, if not eligible for display, the property is excluded.
                    If Not ObjectTree.MultiplePropertyContainerExclusionsHelper.ArePropertiesCompatibleForDisplay(prop, otherProp) Then exclProp = True : Exit For  '...lastly, if not compatible for display, the property is excluded.
                    'Prepare eligible property value containers and collections
                    Dim otherPropContainer As IObjectPropertyContainer = TryGetPropertyAsContainer(otherProp)
                    If Not otherPropContainer Is Nothing Then propValContainers.Add(otherPropContainer)
                    Dim otherPropCollection As List(Of IObjectPropertyContainer) = TryGetPropertyAsContainerCollection(otherProp)
                    If Not otherPropCollection Is Nothing Then propValCollections.Add(otherPropCollection)
                Next
                If Not exclProp Then
                    'This is an eligible property that deserves to be evaluated for lower-level exclusions.
                    Dim allExcludedBelow As Boolean = False
                    If Not propValContainer Is Nothing Then
                        ' Only the compared containers whose value for this property is itself a
                        ' container take part in the recursion.
                        Dim propExcls As List(Of IObjectPropertyContainer) = ObjectTree.MultiplePropertyContainerExclusionsHelper.GetContainerExclusions(propValContainer, propValContainers, allExcludedBelow)
                        excludedProps.AddRange(propExcls)
                    ElseIf Not propValCollection Is Nothing Then
                        Dim propExcls As List(Of IObjectPropertyContainer) = ObjectTree.MultiplePropertyContainerExclusionsHelper.GetContainerCollectionExclusions(propValCollection, propValCollections, allExcludedBelow)
                        excludedProps.AddRange(propExcls)
                    End If
                    ' A nested container or collection whose contents are all excluded makes the
                    ' holding property excluded too. Its nested exclusions stay in the list as
                    ' well.
                    If allExcludedBelow Then
                        exclProp = True
                    End If
                End If
                If exclProp Then
                    excludedProps.Add(prop)     'Exclude the property
                Else
                    allExcluded = False
                End If
            End With
        Next
        Return excludedProps
    End Function


    ''' <summary>
    ''' This overload discards the allExcluded result.
    ''' </summary>
    Public Shared Function GetContainerCollectionExclusions(ByVal collectionToEdit As List(Of IObjectPropertyContainer), _
                                                            ByVal collectionsToCompare As List(Of List(Of IObjectPropertyContainer))) As List(Of IObjectPropertyContainer)
        Dim allExcluded As Boolean
        Return GetContainerCollectionExclusions(collectionToEdit, collectionsToCompare, allExcluded)
    End Function

    Public Shared Function GetContainerCollectionExclusions(ByVal collectionToEdit As List(Of IObjectPropertyContainer), _
                                                            ByVal collectionsToCompare As List(Of List(Of IObjectPropertyContainer)), _
                                                            ByRef allExcluded As Boolean) As List(Of IObjectPropertyContainer)
        Dim excludedCollection As New List(Of IObjectPropertyContainer)
        ' An empty collection leaves this True, so the property holding it is excluded by the
        ' caller.
        allExcluded = True   'allExcluded = False will be set if one container in the collection is not excluded (as we drill down and recursively exclude properties)
        ' Each index picks one entry from the edited collection and the entry at the same index in
        ' every compared collection.
        For Idx As Integer = 0 To collectionToEdit.Count - 1
            Dim propExcluded As Boolean = False
            Dim containerToEdit As IObjectPropertyContainer = collectionToEdit(Idx)
            Dim containersToCompare As New List(Of IObjectPropertyContainer)
            For Each collection As List(Of IObjectPropertyContainer) In collectionsToCompare
                ' Entries are paired by position. If the edited collection has 3 entries and a
                ' compared collection has 2, index 2 is excluded. Extra entries in a longer
                ' compared collection are ignored.
                If Idx >= collection.Count Then
                    'Compare collections while the smallest is able to return (for most use cases of identical collections this is the same size, but it doesn't hurt).
                    'In our case where all compatible "to compare" collections were already found in parent properties above, everything should be fine.
                    propExcluded = True
                    Exit For
                End If
                containersToCompare.Add(collection(Idx))
            Next
            If Not propExcluded Then
                'This is an eligible property that deserves to be evaluated for lower-level exclusions.
                Dim allExcludedBelow As Boolean = False
                Dim propExcls As List(Of IObjectPropertyContainer) = ObjectTree.MultiplePropertyContainerExclusionsHelper.GetContainerExclusions(containerToEdit, containersToCompare, allExcludedBelow)
                excludedCollection.AddRange(propExcls)
                If allExcludedBelow Then
                    propExcluded = True
                End If
            End If
            If propExcluded Then
                ' The entry itself is added after any of its nested exclusions.
                excludedCollection.Add(containerToEdit)    'Remove the collection entry
            Else
                allExcluded = False
            End If
        Next
        Return excludedCollection
    End Function

#End Region

#End Region


End Class
End Namespace
