Namespace Queries
  ''' <summary>
  ''' Ordered resolver list; QueryManager tries its entries from last to first.
  ''' </summary>
  Public Class QueryResolverCollection
    Inherits List(Of IQueryResolver)
  End Class
End Namespace
