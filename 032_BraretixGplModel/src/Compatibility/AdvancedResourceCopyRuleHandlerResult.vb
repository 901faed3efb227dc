Namespace Compatibility
   ''' ============================================================
   ''' <summary>
   ''' AdvancedResourceCopyRuleHandlerEnum enumerates possible 
   ''' outcome for copy rules
   ''' </summary>
   ''' ============================================================
   Public Enum AdvancedResourceCopyRuleHandlerResult
      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' Awaiting should be returned when no rules could be resolved
      ''' </summary>
      ''' ----------------------------------------------------------------------
      Awaiting

      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' Failed should be returned when errors occured during copy 
      ''' execution
      ''' </summary>
      ''' ----------------------------------------------------------------------
      Fail

      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' Success should be returned when copy did well
      ''' </summary>
      ''' ----------------------------------------------------------------------
      Success
   End Enum
End Namespace
