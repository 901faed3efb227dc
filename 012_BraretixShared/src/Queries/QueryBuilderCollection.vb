' A plain list of IQueryBuilder items with no added behaviour.
Namespace Queries

    Public Class QueryBuilderCollection
        Inherits List(Of IQueryBuilder)

        Public Sub New()
            MyBase.New()
        End Sub

    End Class

End Namespace
