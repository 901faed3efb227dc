Namespace Configuration
    ''' <summary>
    ''' Stores information about a generated resource
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CustomProjectResourceInsertionResult

        ''' <summary>
        ''' Built with the parameterless constructor, Resource is Nothing and ConfigurationOverriden
        ''' is False until they are set.
        ''' </summary>
        Private m_Resource As ResourceUsageInfo
        Public Property Resource As ResourceUsageInfo
            Get
                Return m_Resource
            End Get
            Set(value As ResourceUsageInfo)
                m_Resource = value
            End Set
        End Property

        Private m_ConfigurationOverriden As Boolean
        Public Property ConfigurationOverriden As Boolean
            Get
                Return m_ConfigurationOverriden
            End Get
            Set(value As Boolean)
                m_ConfigurationOverriden = value
            End Set
        End Property
        ''' <summary>
        ''' Creates an instance of <see cref="CustomProjectResourceInsertionResult"/>
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Creates an instance of <see cref="CustomProjectResourceInsertionResult"/>
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(resource As ResourceUsageInfo, configurationOverriden As Boolean)
            ' Both values are stored exactly as given; a resource of Nothing is accepted without a
            ' check.
            Me.m_Resource = resource
            Me.m_ConfigurationOverriden = configurationOverriden
        End Sub
    End Class
End Namespace
