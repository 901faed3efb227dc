Namespace Queries

    ''' <summary>
    ''' Represents information about a complex query scheme when it is scanned for
    ''' </summary>
    Public Class ComplexQuerySchemeInfo
        Inherits Object

#Region " Statics, Consts and Members "
        ''' <summary>
        ''' Ordered parts; GeneralQueryResolver resolves them in this order, each result feeding the
        ''' next part.
        ''' </summary>
        Private m_SchemeParts As SimpleQuerySchemeInfoCollection
#End Region

#Region " Constructors "
        Public Sub New()
            MyBase.New()
            m_SchemeParts = New SimpleQuerySchemeInfoCollection
        End Sub
#End Region

#Region " Public Properties "
        Public ReadOnly Property SchemeParts() As SimpleQuerySchemeInfoCollection
            Get
                Return Me.m_SchemeParts
            End Get
        End Property
#End Region

    End Class

End Namespace
