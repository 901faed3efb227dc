Namespace Compatibility
   ''' ============================================================
   ''' <summary>
   ''' The IObjectPairsProvider interface defines the name of 
   ''' object pairs to use with KnownRelocationObjects attributes
   ''' </summary>
   ''' ============================================================
   Public Interface IObjectPairsProvider
      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' Returns a list of object pairs to update
      ''' </summary>
      ''' ----------------------------------------------------------------------
      Function GetObjectPairs() As List(Of KeyValuePair(Of Object, Object))
   End Interface
End Namespace
