' Configures a query manager for one project: it builds the project's root data source and
' view-model query context once, then registers four query schemes, the project query builder and
' a general resolver.
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Shared.Queries

Namespace Queries
    Public Class ProjectQueryManager
        Inherits QueryManager


        Public ReadOnly Property Project As Project
        Private m_DataSource As ProjectQueryDataSource
        Private m_QueryContext As ProjectQueryContext


        Public Overrides ReadOnly Property RootDataSource As Object
            Get
                Return m_DataSource
            End Get
        End Property

        Public Overrides ReadOnly Property QueryContext As Object
            Get
                Return m_QueryContext
            End Get
        End Property


        Public Sub New(ByVal project As Project)
            Me.Project = project
            Me.m_DataSource = New ProjectQueryDataSource(project)
            Me.m_QueryContext = New ProjectQueryContext(project)

            'add queryschemes
            Me.QuerySchemes.Add(New ResourceQueryScheme("Resource"))
            Me.QuerySchemes.Add(New Configuration.Variables.VariableQueryScheme("Variable"))
            Me.QuerySchemes.Add(New Braretix.Shared.Properties.ObjectPropertyQueryScheme("Property"))
            Me.QuerySchemes.Add(New ViewModelQueryScheme("ViewModel"))

            'add builder and resolvers
            Me.QueryBuilders.Add(New ProjectQueryBuilder)
            Me.QueryResolvers.Add(New Braretix.Shared.Queries.GeneralQueryResolver)
        End Sub

    End Class
End Namespace
