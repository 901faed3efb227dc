Namespace Queries
  ''' <summary>
  ''' Ordered scheme list; QueryManager's lookups return its first matching entry.
  ''' </summary>
  Public Class QuerySchemeCollection
    Inherits List(Of IQueryScheme)
  End Class
End Namespace
