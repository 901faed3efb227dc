' Carries relation add and remove notifications. The base holds the relation, and the added and
' removed subclasses add flags telling whether that relation opened or closed the group for its
' property and for its related object. All values are fixed in the constructors and exposed
' read-only.
Namespace Properties
    Public Class ExpressionPropertyRelationEventArgs
        Inherits EventArgs

#Region "Public Properties"
        Public ReadOnly Property Relation() As ExpressionPropertyRelation
            Get
                Return m_Relation
            End Get
        End Property
#End Region

#Region "Private Members"
        Private m_Relation As ExpressionPropertyRelation
#End Region

#Region "Constructors"
        Public Sub New(relation As ExpressionPropertyRelation)
            m_Relation = relation
        End Sub
#End Region
    End Class

    Public Class ExpressionPropertyRelationAddedEventArgs
        Inherits ExpressionPropertyRelationEventArgs

#Region "Public Properties"
        ''' <summary>
        ''' True when the property had no relation before this one was added, so a listener can
        ''' begin watching that property.
        ''' </summary>
        Public ReadOnly Property IsFirstPropertyRelation() As Boolean
            Get
                Return m_IsFirstPropertyRelation
            End Get
        End Property

        ''' <summary>
        ''' The same test for the related object: no relation with it existed before the add.
        ''' </summary>
        Public ReadOnly Property IsFirstRelatedObjectRelation() As Boolean
            Get
                Return m_IsFirstRelatedObjectRelation
            End Get
        End Property
#End Region

#Region "Private Members"
        Private m_IsFirstPropertyRelation As Boolean
        Private m_IsFirstRelatedObjectRelation As Boolean
#End Region

#Region "Constructors"
        Public Sub New(relation As ExpressionPropertyRelation, isFirstPropertyRelation As Boolean, isFirstRelatedObjectRelation As Boolean)
            MyBase.New(relation)
            Me.m_IsFirstPropertyRelation = isFirstPropertyRelation
            Me.m_IsFirstRelatedObjectRelation = isFirstRelatedObjectRelation
        End Sub
#End Region
    End Class

    Public Class ExpressionPropertyRelationRemovedEventArgs
        Inherits ExpressionPropertyRelationEventArgs

#Region "Public Properties"
        ''' <summary>
        ''' True when removing this relation left the property with none, so a listener can stop
        ''' watching it.
        ''' </summary>
        Public ReadOnly Property WasLastPropertyRelation() As Boolean
            Get
                Return m_WasLastPropertyRelation
            End Get
        End Property

        ''' <summary>
        ''' The same test for the related object after the removal.
        ''' </summary>
        Public ReadOnly Property WasLastRelatedObjectRelation() As Boolean
            Get
                Return m_WasLastRelatedObjectRelation
            End Get
        End Property
#End Region

#Region "Private Members"
        Private m_WasLastPropertyRelation As Boolean
        Private m_WasLastRelatedObjectRelation As Boolean
#End Region

#Region "Constructors"
        Public Sub New(relation As ExpressionPropertyRelation, wasLastPropertyRelation As Boolean, wasLastRelatedObjectRelation As Boolean)
            MyBase.New(relation)
            Me.m_WasLastPropertyRelation = wasLastPropertyRelation
            Me.m_WasLastRelatedObjectRelation = wasLastRelatedObjectRelation
        End Sub
#End Region
    End Class
End Namespace
