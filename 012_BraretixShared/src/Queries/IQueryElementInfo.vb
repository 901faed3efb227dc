Namespace Queries
    ''' <summary>
    ''' One element of a query path.
    ''' </summary>
    Public Interface IQueryElementInfo

        ReadOnly Property Name As QueryIdentifierInfo

    End Interface

    ''' <summary>
    ''' A query path element with an index, as in name[index].
    ''' </summary>
    Public Interface IQueryIndexedElementInfo
        Inherits IQueryElementInfo

        ReadOnly Property Index As QueryIdentifierInfo

    End Interface
End Namespace
