' Pairs an expression property with an object it relates to; both are fixed by the constructor and
' exposed read-only.
Namespace Properties
    ''' <summary>
    ''' No equality override, so sets of relations compare by reference: two instances holding the
    ''' same pair are separate entries.
    ''' </summary>
    Public Class ExpressionPropertyRelation
#Region "Public Properties"
        ReadOnly Property [Property]() As IExpressionProperty
            Get
                Return m_Property
            End Get
        End Property

        ReadOnly Property RelatedObject() As Object
            Get
                Return m_RelatedObject
            End Get
        End Property
#End Region

#Region "Private Members"
        Private m_Property As IExpressionProperty
        Private m_RelatedObject As Object
#End Region

#Region "Constructors"
        Public Sub New(prop As IExpressionProperty, relatedObject As Object)
            m_Property = prop
            m_RelatedObject = relatedObject
        End Sub
#End Region
    End Class
End Namespace
