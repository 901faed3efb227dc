Imports Braretix.Gpl.Model.Configuration

Namespace Compatibility
   ''' ============================================================
   ''' <summary>
   ''' IAdvancedResourceCopyRuleHandler defines a copy handler
   ''' interface
   ''' </summary>
   ''' ============================================================
   Public Interface IAdvancedResourceCopyRuleHandler
      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' Rule name 
      ''' </summary>
      ''' ----------------------------------------------------------------------
      ReadOnly Property Name() As String

      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' Current result of the rule
      ''' </summary>
      ''' ----------------------------------------------------------------------
      ReadOnly Property Result() As AdvancedResourceCopyRuleHandlerResult

      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' Access to the exception, if Result value is 'Failed'
      ''' </summary>
      ''' ----------------------------------------------------------------------
      ReadOnly Property Exception() As Exception

      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' Execute the given Copy from a resource into the to
      ''' another one
      ''' </summary>
      ''' <param name="fromResource"></param>
      ''' <param name="toResource"></param>
      ''' ----------------------------------------------------------------------
      Sub Execute( _
         ByVal fromResource As AdvancedConfigurableResource, _
         ByVal toResource As AdvancedConfigurableResource)
   End Interface
End Namespace
