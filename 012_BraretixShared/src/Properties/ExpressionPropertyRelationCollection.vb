Imports Braretix.Shared.Collections

Namespace Properties
    ''' <summary>
    ''' Keeps three indexes in step: the set of all relations, and lists grouped by property and by
    ''' related object. An index key exists only while its list is non-empty.
    ''' </summary>
    Public Class ExpressionPropertyRelationCollection
        Implements System.Collections.IEnumerable,
                    System.Collections.Generic.IEnumerable(Of ExpressionPropertyRelation)

#Region "Public Properties"
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.m_Relations.Count
            End Get
        End Property
#End Region

#Region "Private Members"
        Private m_Relations As New HashSet(Of ExpressionPropertyRelation)
        Private m_PropertyRelations As New Dictionary(Of IExpressionProperty, List(Of ExpressionPropertyRelation))
        ''' <summary>
        ''' Related objects are dictionary keys, so they must not be Nothing and are matched by
        ''' their own Equals.
        ''' </summary>
        Private m_RelatedObjectRelations As New Dictionary(Of Object, List(Of ExpressionPropertyRelation))
#End Region

#Region "Events"
#Region "Related With Relation Add/Remove"
        ''' <summary>
        ''' Declared with the base args type but always raised with the Added subclass;
        ''' RelationRemoved always carries the Removed subclass. Handlers can cast to read the
        ''' flags.
        ''' </summary>
        Public Event RelationAdded(sender As Object, e As ExpressionPropertyRelationEventArgs)
        Public Event RelationRemoved(sender As Object, e As ExpressionPropertyRelationEventArgs)
#End Region
#End Region

#Region "Methods"
#Region "Additional Functionalities"
        Private Sub OnRelationAdded(relation As ExpressionPropertyRelation, _
                                    isFirstPropertyRelation As Boolean, _
                                    isFirstRelatedObjectRelation As Boolean)
            RaiseEvent RelationAdded(Me, _
                New ExpressionPropertyRelationAddedEventArgs( _
                    relation, isFirstPropertyRelation, isFirstRelatedObjectRelation))
        End Sub
        Private Sub OnRelationRemoved(relation As ExpressionPropertyRelation, _
                                      wasLastPropertyRelation As Boolean, _
                                      wasLastRelatedObjectRelation As Boolean)
            RaiseEvent RelationRemoved(Me, _
                New ExpressionPropertyRelationRemovedEventArgs( _
                    relation, wasLastPropertyRelation, wasLastRelatedObjectRelation))
        End Sub
#End Region

#Region "Relation Management"
        ''' <summary>Clear all Relations</summary>
        Public Sub Clear()
            ' A snapshot is taken because Remove changes the set while it is being walked. Each
            ' removal raises RelationRemoved.
            Dim relations() As ExpressionPropertyRelation = m_Relations.ToArray

            For Each relation In relations
                Me.Remove(relation)
            Next
        End Sub

        ''' <summary>Add a new Relation</summary>
        ''' <param name="relation">The Relation to add</param>
        Public Sub Add(relation As ExpressionPropertyRelation)
            ' A relation already in the set is ignored: the lists are left as they are and no
            ' event is raised.
            If Not m_Relations.Add(relation) Then
                Return
            End If

            Dim isFirstPropertyRelation As Boolean = False
            AddToPropertyRelations(relation, isFirstPropertyRelation)

            Dim isFirstRelatedObjectRelation As Boolean = False
            AddToRelatedObjectRelations(relation, isFirstRelatedObjectRelation)

            ' Raised after all three indexes are updated, so handlers see a consistent collection.
            OnRelationAdded(relation, _
                            isFirstPropertyRelation, _
                            isFirstRelatedObjectRelation)
        End Sub

        ''' <summary>Add a relation to the PropertyRelations collection</summary>
        ''' <param name="relation">The Relation to add</param>
        ''' <param name="isFirstRelation">Returns True if the relation is the first relation with that specific property</param>
        Private Sub AddToPropertyRelations(relation As ExpressionPropertyRelation,
                                           ByRef isFirstRelation As Boolean)
            isFirstRelation = False

            Dim relations As List(Of ExpressionPropertyRelation) = Nothing
            If Not m_PropertyRelations.TryGetValue(relation.Property, relations) Then
                relations = New List(Of ExpressionPropertyRelation)

                m_PropertyRelations.Add(relation.Property, relations)

                isFirstRelation = True
            End If

            relations.Add(relation)
        End Sub

        ''' <summary>Add a relation to the RelatedObjectRelations collection</summary>
        ''' <param name="relation">The Relation to add</param>
        ''' <param name="isFirstRelation">Returns True if the relation is the first relation with that specific related object</param>
        Private Sub AddToRelatedObjectRelations(relation As ExpressionPropertyRelation,
                                                ByRef isFirstRelation As Boolean)
            isFirstRelation = False

            Dim relations As List(Of ExpressionPropertyRelation) = Nothing
            If Not m_RelatedObjectRelations.TryGetValue(relation.RelatedObject, relations) Then
                relations = New List(Of ExpressionPropertyRelation)

                m_RelatedObjectRelations.Add(relation.RelatedObject, relations)

                isFirstRelation = True
            End If

            relations.Add(relation)
        End Sub

        ''' <summary>Remove a Relation</summary>
        ''' <param name="relation">The Relation to remove</param>
        Public Function Remove(relation As ExpressionPropertyRelation) As Boolean
            ' An unknown relation returns False and raises no event.
            If Not m_Relations.Remove(relation) Then
                Return False
            Else
                Dim wasLastPropertyRelation As Boolean = False
                RemoveFromPropertyRelations(relation, wasLastPropertyRelation)

                Dim wasLastRelatedObjectRelation As Boolean = False
                RemoveFromRelatedObjectRelations(relation, wasLastRelatedObjectRelation)

                OnRelationRemoved(relation, _
                                  wasLastPropertyRelation, _
                                  wasLastRelatedObjectRelation)

                Return True
            End If
        End Function

        ''' <summary>Remove a relation from the PropertyRelations collection</summary>
        ''' <param name="relation">The Relation to remove</param>
        ''' <param name="wasLastRelation">Returns True if the relation was the last relation with that specific property</param>
        Private Function RemoveFromPropertyRelations(relation As ExpressionPropertyRelation,
                                                     ByRef wasLastRelation As Boolean) As Boolean
            Dim result As Boolean = False

            wasLastRelation = False

            Dim relations As List(Of ExpressionPropertyRelation) = Nothing
            If m_PropertyRelations.TryGetValue(relation.Property, relations) Then
                result = relations.Remove(relation)

                ' The empty list is dropped with its key, so the next add for this property
                ' reports itself as first.
                If relations.Count = 0 Then
                    m_PropertyRelations.Remove(relation.Property)

                    wasLastRelation = True
                End If
            End If

            Return result
        End Function

        ''' <summary>Remove a relation from the RelatedObjectRelations collection</summary>
        ''' <param name="relation">The Relation to remove</param>
        ''' <param name="wasLastRelation">Returns True if the relation was the last relation with that specific related object</param>
        Private Function RemoveFromRelatedObjectRelations(relation As ExpressionPropertyRelation,
                                                          ByRef wasLastRelation As Boolean) As Boolean
            Dim result As Boolean = False

            wasLastRelation = False

            Dim relations As List(Of ExpressionPropertyRelation) = Nothing
            If m_RelatedObjectRelations.TryGetValue(relation.RelatedObject, relations) Then
                result = relations.Remove(relation)

                ' Same rule as for properties: an emptied list takes its key with it.
                If relations.Count = 0 Then
                    m_RelatedObjectRelations.Remove(relation.RelatedObject)

                    wasLastRelation = True
                End If
            End If

            Return result
        End Function

        ''' <summary>Validate if the object contains has a relation</summary>
        ''' <param name="relation">The object to test</param>
        Public Function Contains(relation As ExpressionPropertyRelation) As Boolean
            Return m_Relations.Contains(relation)
        End Function

        ''' <summary>Return the Relations of a property</summary>
        ''' <param name="prop">The property to search for</param>
        Public Function GetRelationsAsProperty(prop As IExpressionProperty) As List(Of ExpressionPropertyRelation)
            Dim relations As List(Of ExpressionPropertyRelation) = Nothing

            ' An unknown property yields a new empty list, never Nothing.
            If Not m_PropertyRelations.TryGetValue(prop, relations) Then
                Return New List(Of ExpressionPropertyRelation)
            Else
                ' A copy is returned, so callers can change it without touching the index.
                Return New List(Of ExpressionPropertyRelation)(relations)
            End If
        End Function

        ''' <summary>Return the Relations of a related object</summary>
        ''' <param name="relatedObject">The related object to search for</param>
        Public Function GetRelationsAsRelatedObject(relatedObject As Object) As List(Of ExpressionPropertyRelation)
            Dim relations As List(Of ExpressionPropertyRelation) = Nothing

            If Not m_RelatedObjectRelations.TryGetValue(relatedObject, relations) Then
                Return New List(Of ExpressionPropertyRelation)
            Else
                ' A copy, for the same reason as GetRelationsAsProperty.
                Return New List(Of ExpressionPropertyRelation)(relations)
            End If
        End Function
#End Region

#Region "IEnumerable Interface"
        ''' <summary>Get the HashSet Enumerator</summary>
        ''' <returns>The enumerator</returns>
        Private Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' Enumerates the set directly. Order is not defined, and adding or removing during
            ' enumeration makes the HashSet enumerator throw.
            Return m_Relations.GetEnumerator
        End Function

        ''' <summary>Get the HashSet Generic Enumerator</summary>
        ''' <returns>The generic enumerator</returns>
        Private Function GetGenericEnumerator() As IEnumerator(Of ExpressionPropertyRelation) Implements IEnumerable(Of ExpressionPropertyRelation).GetEnumerator
            Return m_Relations.GetEnumerator
        End Function
#End Region
#End Region
    End Class
End Namespace
