Imports Braretix.Gpl.Model.Configuration

Namespace UIPlatforms.ResourceViewers

    ''' <summary>
    ''' One row of a <see cref="ResourceViewGrid"/>: wraps the resource shown in the row. The grid
    ''' keeps the wrapper in the row's Tag.
    ''' </summary>
    Public Class ResourceWrapper

        Private m_Resource As ResourceUsageInfo

        Public Sub New(ByVal resource As ResourceUsageInfo)
            m_Resource = resource
        End Sub

        Public ReadOnly Property Resource() As ResourceUsageInfo
            Get
                Return m_Resource
            End Get
        End Property

        ''' <summary>
        ''' False once the wrapped resource is gone from its project (or there is none).
        ''' </summary>
        Public ReadOnly Property IsBound() As Boolean
            Get
                Return m_Resource IsNot Nothing AndAlso m_Resource.IsInsideProject
            End Get
        End Property

        Public ReadOnly Property ResourceType() As Type
            Get
                Return m_Resource.GetType()
            End Get
        End Property

        Public ReadOnly Property Index() As Integer
            Get
                Return m_Resource.Index
            End Get
        End Property

        Public Overridable Property Name() As String
            Get
                Return m_Resource.Name
            End Get
            Set(ByVal value As String)
                m_Resource.Name = value
            End Set
        End Property

    End Class

End Namespace
