Namespace CodeLibrary
   ''' ============================================================
   ''' <summary>
   ''' Iinterface to implement for classes providing custom 
   ''' AutoIncrementHelper related to UserCodeLib.
   ''' </summary>
   ''' <remarks>
   ''' Classes implementing this interface should also implement
   ''' the CustomAutoIncrementationProviderAttribute
   ''' </remarks>
   ''' ============================================================
   Public Interface ICustomAutoIncrementationProvider
      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' Provides the AutoIncrementHelper holding the scopes and rules
      ''' </summary>
      ''' <returns>
      ''' the AutoIncrementHelper
      ''' </returns>
      ''' ----------------------------------------------------------------------
      Function ProvideAutoIncrementHelper(ByVal project As Project) As AutoIncrementHelper
   End Interface
End Namespace
